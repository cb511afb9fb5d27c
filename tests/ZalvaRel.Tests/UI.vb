Imports System.Reflection
Imports ZalvaRel.M12

''' <summary>
''' Drives the program as a user would: a fresh data folder, the main window, and a watcher that
''' answers the modal dialogs the program opens while an action runs.
''' </summary>
Public Module UI

    Public ReadOnly TestData As String = Path.Combine(Application.StartupPath, "TestData")
    Public Const TestCompFile As String = "Comp20261214120000000~Test Cup~Oslo~20261214.dat"

    ''' <summary>Empties the program's data folder, optionally puts the test competition in it, and opens the main window.</summary>
    Public Function StartProgram(Optional withTestComp As Boolean = True) As frm_Start
        Dim data As String = Path.Combine(Application.StartupPath, "Data")
        If Directory.Exists(data) Then Directory.Delete(data, True)
        If withTestComp Then
            Directory.CreateDirectory(Path.Combine(data, "Prod", "Competitions"))
            File.Copy(Path.Combine(TestData, TestCompFile), Path.Combine(data, "Prod", "Competitions", TestCompFile))
        End If
        Dim f As New frm_Start
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>Lets the program run until done is True, 20 seconds at most.</summary>
    Public Sub WaitFor(done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(20)
        Pump(100)
        Do Until done() OrElse Now > until
            Pump(50)
        Loop
        Pump(200)
    End Sub

    ''' <summary>Lets the window system and the program's timers run for a moment.</summary>
    Public Sub Pump(Optional ms As Integer = 300)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs action; each modal dialog that opens meanwhile is given to handler, or closed with
    ''' answer when handler is Nothing or returns False. Returns "caption: text" of each dialog.
    ''' </summary>
    Public Function WithDialogs(action As Action, Optional answer As DialogResult = DialogResult.OK,
                                Optional handler As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Modal AndAlso f.Visible AndAlso handled.Add(f) Then
                                       seen.Add(f.Text & ": " & TextOf(f))
                                       ' On a timer of its own, so that this one still ticks in a dialog the handler opens.
                                       Dim d As Form = f
                                       Dim once As New Timer With {.Interval = 1}
                                       AddHandler once.Tick, Sub()
                                                                 once.Dispose()
                                                                 If handler Is Nothing OrElse Not handler(d) Then Press(d, answer)
                                                             End Sub
                                       once.Start()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
            Application.DoEvents()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>Clicks the dialog's button for answer ("OK", "Yes", ...), or sets its result where it has none.</summary>
    Public Sub Press(d As Form, answer As DialogResult)
        Dim b As Button = AllControls(d).OfType(Of Button).FirstOrDefault(Function(x) x.DialogResult = answer OrElse x.Text.Replace("&", "") = answer.ToString())
        If b IsNot Nothing Then b.PerformClick() Else d.DialogResult = answer
    End Sub

    ''' <summary>The text a dialog shows: Mono's message box keeps it in a field, other forms in their controls.</summary>
    Public Function TextOf(f As Form) As String
        Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fi IsNot Nothing Then Return CStr(fi.GetValue(f))
        Return String.Join(" ", AllControls(f).Select(Function(c) c.Text))
    End Function

    Public Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Opens the test competition (or the list's item) through File > Open Competition, choosing it in the dialog.</summary>
    Public Sub OpenTestComp(f As frm_Start, Optional item As Integer = 0)
        WithDialogs(Sub() f.tsmi_File_OpenComp.PerformClick(),
                    handler:=Function(d)
                                 If TypeOf d IsNot frm_OpnComp Then Return False
                                 AllControls(d).OfType(Of ListView).First().Items(item).Selected = True
                                 AllControls(d).OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                 Return True
                             End Function)
    End Sub

    ''' <summary>Serves a fresh copy of stubs/ftp in root as the results server stand-in, as the README starts it.</summary>
    Public Function StartStandIn(root As String) As Process
        If Directory.Exists(root) Then Directory.Delete(root, True)
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Application.StartupPath, "FtpStandIn"), root)
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3",
            "-m pyftpdlib -i 127.0.0.1 -p 2121 -w -d " & root & " -u results -P results") With {.UseShellExecute = False, .RedirectStandardError = True})
        Threading.Thread.Sleep(1500)
        Return server
    End Function

    Public Sub StopStandIn(server As Process)
        server.Kill()
        server.WaitForExit()
    End Sub

End Module
