''' <summary>
''' Helpers of the main window: competition file names, the last-used competitions list, the
''' info labels, the form slots, test logging and the logo files.
''' </summary>
Partial Public Module M4

    ''' <summary>
    ''' The file name of a path, without its extension when removeExtension is True.
    ''' </summary>
    Public Function FindFileName(ByVal fullPath As String, ByVal removeExtension As Boolean) As String
        Dim pName As String = fullPath.Substring(fullPath.LastIndexOfAny({"\"c, "/"c}) + 1)
        If removeExtension AndAlso pName.Contains(".") Then pName = pName.Substring(0, pName.LastIndexOf("."c))
        Return pName
    End Function

    ''' <summary>
    ''' A new competition ID of 21 characters, "Comp" and the time to the millisecond.
    ''' </summary>
    Public Function CreateCompID() As String
        Return "Comp" & Now.ToString("yyyyMMddHHmmssfff")
    End Function

    ''' <summary>
    ''' Splits a competition file name (ID, name, location and date joined by sp_FileNameSeparator)
    ''' into its parts. A missing part is returned as Nothing.
    ''' </summary>
    Public Sub SplitCompFileName2(ByVal fullPath As String, ByRef compID As String, ByRef compName As String,
                                  ByRef compLocation As String, ByRef compDateString As String)
        Dim pParts() As String = FindFileName(fullPath, True).Split({sp_FileNameSeparator}, StringSplitOptions.None)
        ReDim Preserve pParts(3)
        compID = pParts(0)
        compName = pParts(1)
        compLocation = pParts(2)
        compDateString = pParts(3)
    End Sub

    Private Function LastUsedCompFile() As String
        Return spDataFolder & "LastUsedComps.dat"
    End Function

    ''' <summary>
    ''' Reads the last-used competitions list, one "CompID Tab DisplayName" line each.
    ''' </summary>
    Public Sub ReadLastUsedCompFile()
        LUCs.Clear()
        If Not IO.File.Exists(LastUsedCompFile) Then Exit Sub
        For Each pLine As String In IO.File.ReadAllLines(LastUsedCompFile)
            Dim pParts() As String = pLine.Split(ControlChars.Tab)
            If pParts.Length = 2 Then LUCs.Add(New LastUsedComp With {.CompID = pParts(0), .DisplayName = pParts(1)})
        Next
    End Sub

    Public Sub WriteLastUsedCompFile()
        IO.File.WriteAllLines(LastUsedCompFile, LUCs.Select(Function(luc) luc.CompID & ControlChars.Tab & luc.DisplayName).ToArray)
    End Sub

    ''' <summary>
    ''' "InsertNewEntryAtTop" puts the open competition first in LUCs and saves the list. Then the
    ''' last-used items of the File menu are made again; each Name is its index into LUCs.
    ''' </summary>
    Public Sub Create_LUC_MenuItems2(ByVal mode As String)
        Const MaxNumLUCs As Integer = 5

        If mode = "InsertNewEntryAtTop" AndAlso sp_CompID <> "" Then
            LUCs.RemoveAll(Function(luc) luc.CompID = sp_CompID)
            LUCs.Insert(0, New LastUsedComp With {.CompID = sp_CompID, .DisplayName = sp_CompDisplayName})
            If LUCs.Count > MaxNumLUCs Then LUCs.RemoveRange(MaxNumLUCs, LUCs.Count - MaxNumLUCs)
            WriteLastUsedCompFile()
        End If

        Dim pItems As ToolStripItemCollection = F0.M0.DropDownItems
        For i As Integer = pItems.Count - 1 To 0 Step -1
            If "LUC".Equals(pItems(i).Tag) Then pItems.RemoveAt(i)
        Next
        Dim pPos As Integer = pItems.IndexOf(F0.tss_BeforeFileExit) + 1
        For n As Integer = 0 To LUCs.Count - 1
            Dim pItem As New ToolStripMenuItem((n + 1) & " " & LUCs(n).DisplayName)
            pItem.Name = CStr(n)
            pItem.Tag = "LUC"
            F0.JoinLUCMenuItem(pItem)
            pItems.Insert(pPos + n, pItem)
        Next
        If LUCs.Count > 0 Then pItems.Insert(pPos + LUCs.Count, New ToolStripSeparator With {.Tag = "LUC"})
    End Sub

    ''' <summary>
    ''' Shows or hides the info labels of the main window; infoText goes to lbl_Info1 to lbl_Info6.
    ''' </summary>
    Public Sub ReSetUserInfo(ByVal showInfo As Boolean, ByVal infoText As String)
        With F0
            .lbl_Info0.Visible = showInfo
            .lbl_Info0vrf.Visible = showInfo
            For Each pLabel As Label In { .lbl_Info1, .lbl_Info2, .lbl_Info3, .lbl_Info4, .lbl_Info5, .lbl_Info6}
                pLabel.Text = infoText
                pLabel.Visible = showInfo
            Next
        End With
    End Sub

    ''' <summary>
    ''' Test logging (sp_FormsTest): appends one line per call to FormsTest.log in the data folder.
    ''' </summary>
    Public Sub LogActiveSub2(ByVal className As String, ByVal subName As String, ByVal isEntry As Boolean,
                             ByVal info As String, ByVal isExit As Boolean, ByVal result As String)
        Dim pLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab & className & "." & subName & vbTab &
                              If(isEntry, "Enter", If(isExit, "Exit", "")) & vbTab & info & vbTab & result & vbCrLf
        IO.File.AppendAllText(spDataFolder & "FormsTest.log", pLine)
    End Sub

    ''' <summary>
    ''' Frees slot n of a closed form and updates the main menu. While the closing form is still
    ''' the active child, MdiChildActivate of the main window updates the menu afterwards.
    ''' </summary>
    Public Sub SetThisFormToNothing(ByVal n As Integer)
        Frm(1, n) = Nothing
        If sp_ActiveFormNum = n Then sp_ActiveFormNum = 0
        If sp_ActiveFormNum <> 0 OrElse F0.ActiveMdiChild Is Nothing Then F0.UpdateMainMenuItems9()
    End Sub

    ''' <summary>
    ''' The left and right logo file names of the prints, kept in a small text file.
    ''' </summary>
    Public Class LogoFiles
        Public Left As String = ""
        Public Right As String = ""
        Private ReadOnly _file As String

        Public Sub New(ByVal file As String)
            _file = file
            If IO.File.Exists(_file) Then
                Dim pLines() As String = IO.File.ReadAllLines(_file)
                If pLines.Length > 0 Then Left = pLines(0)
                If pLines.Length > 1 Then Right = pLines(1)
            End If
        End Sub

        Public Sub SaveToFile()
            IO.File.WriteAllLines(_file, {Left, Right})
        End Sub
    End Class

End Module
