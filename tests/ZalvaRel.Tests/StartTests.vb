Imports ZalvaRel.M12

''' <summary>The program's start and the main window's menu (issue: build and start).</summary>
<Collection("UI")>
Public Class StartTests

    <Fact>
    Public Sub Start_OpensMdiParent_AndRenamesCompetitionWithEmptyName()
        Dim comps As String = Path.Combine(Application.StartupPath, "Data", "Prod", "Competitions")
        Dim data As String = Path.Combine(Application.StartupPath, "Data")
        If Directory.Exists(data) Then Directory.Delete(data, True)
        Directory.CreateDirectory(comps)
        File.WriteAllLines(Path.Combine(comps, "Comp20260101000000000~~Oslo~20260101.dat"),
                           {"45", "", "", "", "0", "Spring Cup", "Oslo", "1 Jan 2026"})
        Dim f As frm_Start = Nothing
        Dim msgs = WithDialogs(Sub()
                                   f = New frm_Start
                                   f.Show()
                                   Pump()
                               End Sub)
        Try
            Assert.Same(f, F0)
            Assert.True(f.IsMdiContainer)
            Assert.True(f.Width >= Screen.PrimaryScreen.WorkingArea.Width, "maximized: " & f.Bounds.ToString())
            Assert.NotNull(f.BackgroundImage)
            Assert.Contains(msgs, Function(m) m.Contains("invalid name"))
            Assert.True(File.Exists(Path.Combine(comps, "Comp20260101000000000~Spring Cup~Oslo~20260101.dat")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MenuForms_OpenInsideMainWindow_EnabledAndHighlighted()
        Dim f As frm_Start = StartProgram()
        Try
            Assert.False(f.M2.Enabled)
            OpenTestComp(f)
            Comp.FormIsSaved(5) = True
            f.UpdateMainMenuItems9()
            Dim items = {f.tsmi_M1, f.M2, f.M3, f.M4, f.tsmi_M6_Signs, f.tsmi_M6_AP, f.tsmi_M6_AR}
            Dim top = {f.tsmi_M1, f.M2, f.M3, f.M4, f.M6, f.M6, f.M6}
            For i As Integer = 0 To items.Length - 1
                Dim slot As Integer = If(i < 4, i + 1, i + 2)
                Assert.True(items(i).Enabled, items(i).Text)
                items(i).PerformClick()
                Application.DoEvents()
                Assert.Same(f, Frm(1, slot).MdiParent)
                Assert.Same(Frm(1, slot), f.ActiveMdiChild)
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
            f.tsmi_ChooseLanguage.Enabled = True
            f.tsmi_ChooseLanguage.PerformClick()
            Assert.True(f.tsmi_LguComp.Available AndAlso f.tsmi_LguRaces.Available)
        Finally
            f.Close()
        End Try
    End Sub

End Class
