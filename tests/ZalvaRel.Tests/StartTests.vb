Imports ZalvaRel.M12

''' <summary>The program's start and the main window's menu (issue: build and start).</summary>
<Collection("UI")>
Public Class StartTests

    ''' <summary>
    ''' Starts from an empty data folder holding two competition files whose name part between the
    ''' tildes is empty; one is expected to get its name from its content, the other to be reported
    ''' as an unknown format and left unchanged.
    ''' </summary>
    <Fact>
    Public Sub Start_OpensMdiParent_AndRenamesCompetitionWithEmptyName()
        Dim comps As String = Path.Combine(Application.StartupPath, "Data", "Prod", "Competitions")
        Dim data As String = Path.Combine(Application.StartupPath, "Data")
        ' Deleting the whole Data folder first means no file left by an earlier test is seen when
        ' the window starts.
        If Directory.Exists(data) Then Directory.Delete(data, True)
        Directory.CreateDirectory(comps)
        File.WriteAllLines(Path.Combine(comps, "Comp20260101000000000~~Oslo~20260101.dat"),
                           {"45", "", "", "", "0", "Spring Cup", "Oslo", "1 Jan 2026"})
        ' A file of a format the program doesn't know is left as it is.
        Dim unknown As String = Path.Combine(comps, "Comp20260102000000000~~Bergen~20260102.dat")
        File.WriteAllLines(unknown, {"39", "", "", "", "0", "Autumn Cup", "Bergen", "2 Jan 2026"})
        Dim f As frm_Start = Nothing
        ' Message boxes raised while the window starts are answered with OK, and their "caption:
        ' text" strings are returned for the asserts below to search.
        Dim msgs = WithDialogs(Sub()
                                   f = New frm_Start
                                   f.Show()
                                   Pump()
                               End Sub)
        Try
            Assert.Same(f, F0)
            Assert.True(f.IsMdiContainer)
            ' A width at least that of the screen's working area is taken as the sign that the
            ' window opened maximized; the bounds go into the failure message.
            Assert.True(f.Width >= Screen.PrimaryScreen.WorkingArea.Width, "maximized: " & f.Bounds.ToString())
            Assert.NotNull(f.BackgroundImage)
            Assert.Contains(msgs, Function(m) m.Contains("invalid name"))
            ' The empty name part becomes "Spring Cup", the sixth line of the file, while the
            ' stamp, place and date parts keep their values.
            Assert.True(File.Exists(Path.Combine(comps, "Comp20260101000000000~Spring Cup~Oslo~20260101.dat")))
            Assert.Contains(msgs, Function(m) m.Contains("Unknown file format"))
            Assert.True(File.Exists(unknown))
        Finally
            ' Closing in Finally means a failed assert does not leave the main window open for the
            ' next test in the UI collection.
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Start_FillsEmptyNameParts_OfOwnFormatFiles_FromTheirNameAndLocation()
        Dim comps As String = Path.Combine(Application.StartupPath, "Data", "Prod", "Competitions")
        Dim print As String = Path.Combine(Application.StartupPath, "Data", "Prod", "Print")
        Dim data As String = Path.Combine(Application.StartupPath, "Data")
        If Directory.Exists(data) Then Directory.Delete(data, True)
        Directory.CreateDirectory(comps)
        ' Each copy of the test competition gets the file's first 21 characters as its stamp, plus
        ' the given name, location and date text, so its content can fill gaps in its file name
        ' and the reverse.
        Dim own = Sub(file As String, name As String, place As String, duration As String)
                      IO.File.WriteAllText(Path.Combine(comps, file), IO.File.ReadAllText(Path.Combine(TestData, TestCompFile)) _
                          .Replace("Comp20261214120000000", Strings.Left(file, 21)).Replace("Value=Test Cup", "Value=" & name) _
                          .Replace("Location, Key=N/A, Value=Oslo", "Location, Key=N/A, Value=" & place).Replace("14 Dec 2026", duration))
                  End Sub
        own("Comp20261216000000000~Ski Relay~~20261216.dat", "Ski Relay", "Geilo", "16 Dec 2026")
        own("Comp20261215000000000~~Bergen~20261215.dat", "Fjell Cup", "Bergen", "15 Dec 2026")
        own("Comp20261217000000000~Polar Cup~Tromso~20261217.dat", "Polar Cup", "", "17 Dec 2026")
        ' Print folders carry the same name as their competition file without ".dat" and are
        ' expected to be renamed along with it.
        Directory.CreateDirectory(Path.Combine(print, "Comp20261216000000000~Ski Relay~~20261216"))
        Directory.CreateDirectory(Path.Combine(print, "Comp20261215000000000~~Bergen~20261215"))
        Dim f As frm_Start = Nothing
        ' This is a function so that the program can be started again at the end and the dialogs
        ' of that second start checked.
        Dim start = Function() WithDialogs(Sub()
                                               f = New frm_Start
                                               f.Show()
                                               Pump()
                                           End Sub)
        start()
        Try
            ' The names are sorted because GetFiles gives no set order; the missing name, "Fjell
            ' Cup", and the missing place, "Geilo", come from the files' content.
            Assert.Equal({"Comp20261215000000000~Fjell Cup~Bergen~20261215.dat", "Comp20261216000000000~Ski Relay~Geilo~20261216.dat",
                          "Comp20261217000000000~Polar Cup~Tromso~20261217.dat"},
                         Directory.GetFiles(comps).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
            Assert.True(Directory.Exists(Path.Combine(print, "Comp20261216000000000~Ski Relay~Geilo~20261216")))
            Assert.True(Directory.Exists(Path.Combine(print, "Comp20261215000000000~Fjell Cup~Bergen~20261215")))
            ' Sorted by name: Fjell Cup, Polar Cup (its empty Location filled from the file name), Ski Relay.
            For Each c In {"Fjell Cup, Bergen, 15 Dec 2026", "Polar Cup, Tromso, 17 Dec 2026", "Ski Relay, Geilo, 16 Dec 2026"}.Select(Function(t, i) (t, i))
                OpenTestComp(f, c.i)
                Assert.Equal(c.t, Frm(1, 1).Text)
                ' The competition is closed before the next item is opened.
                f.tsmi_FileCloseComp.PerformClick()
            Next
            f.Close()
            ' No "invalid name" message is expected on the second start, since the first start
            ' already fixed the names.
            Assert.DoesNotContain(start(), Function(m) m.Contains("invalid name"))
        Finally
            ' By now f holds the second window.
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MenuForms_OpenInsideMainWindow_EnabledAndHighlighted()
        Dim f As frm_Start = StartProgram()
        Try
            Assert.False(f.M2.Enabled)
            OpenTestComp(f)
            ' Form 5 is marked as saved before the menu items are recomputed, which the items
            ' checked below need in order to be enabled.
            Comp.FormIsSaved(5) = True
            f.UpdateMainMenuItems9()
            Dim items = {f.tsmi_M1, f.M2, f.M3, f.M4, f.tsmi_M6_Signs, f.tsmi_M6_AP, f.tsmi_M6_AR}
            Dim top = {f.tsmi_M1, f.M2, f.M3, f.M4, f.M6, f.M6, f.M6}
            For i As Integer = 0 To items.Length - 1
                ' The first four items open slots 1 to 4, and the rest skip slot 5: for example,
                ' index 4 opens slot 6 and index 6 opens slot 8.
                Dim slot As Integer = If(i < 4, i + 1, i + 2)
                Assert.True(items(i).Enabled, items(i).Text)
                items(i).PerformClick()
                Application.DoEvents()
                Assert.Same(f, Frm(1, slot).MdiParent)
                Assert.Same(Frm(1, slot), f.ActiveMdiChild)
                ' The highlight sits on the top-level item, which the parallel array top gives for
                ' each clicked item.
                Assert.Equal(spActiveTSMIBackColor, top(i).BackColor)
            Next
            Assert.Equal("Teams", f.M3.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HelpItems_Licence_FormConfirmation_AndLanguageChoice()
        Dim f As frm_Start = StartProgram(False)
        Try
            Dim msgs = WithDialogs(Sub() f.tsmi_Licence.PerformClick())
            Assert.Single(msgs)
            f.TestToolStripMenuItem.PerformClick()
            Assert.True(tpComfirmWhenFormsOpen)
            ' Enabled is set by hand because PerformClick does nothing on a disabled item.
            f.tsmi_ChooseLanguage.Enabled = True
            f.tsmi_ChooseLanguage.PerformClick()
            ' Available reflects each item's own visibility setting, so it holds even while its
            ' dropdown is closed.
            Assert.True(f.tsmi_LguComp.Available AndAlso f.tsmi_LguRaces.Available)
        Finally
            f.Close()
        End Try
    End Sub

End Class
