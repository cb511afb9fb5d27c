Imports ZalvaRel.M12

''' <summary>The score sheets, frm_OSS (issues: score sheets open, scoring, printouts, upload).</summary>
<Collection("UI")>
Public Class OssTests

    Private Shared ReadOnly Heat1Teams As String() = {"Norway", "Sweden", "Denmark", "Finland"}

    ''' <summary>Opens the test competition and Score Sheets, answering the first-load dialogs with OK.</summary>
    Friend Shared Function OpenScoreSheets(f As frm_Start, Optional msgs As List(Of String) = Nothing) As frm_OSS
        Dim seen = WithDialogs(Sub()
                                   f.M5.PerformClick()
                                   Pump(1500)
                               End Sub)
        If msgs IsNot Nothing Then msgs.AddRange(seen)
        Return CType(Frm(1, 5), frm_OSS)
    End Function

    ''' <summary>The texts of the score sheet's visible text boxes that are not empty, line by line, left to right.</summary>
    Private Shared Function ShownTexts(oss As frm_OSS) As String()
        Return AllControls(oss).OfType(Of TextBox).Where(Function(t) t.Visible AndAlso t.Text <> "") _
            .OrderBy(Function(t) t.Top).ThenBy(Function(t) t.Left).Select(Function(t) t.Text).ToArray()
    End Function

    <Fact>
    Public Sub ScoreSheets_FirstLoad_AsksSetUp_AndShowsFirstHeat()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim msgs As New List(Of String)
            Dim oss As frm_OSS = OpenScoreSheets(f, msgs)
            Assert.Same(f, oss.MdiParent)
            Assert.Contains(msgs, Function(m) m.StartsWith("Configure (Semi-)Finals: The score sheets are opened for the first time"))
            Assert.Contains(msgs, Function(m) m.StartsWith("Score Sheet Switches:"))
            Dim buttons = AllControls(oss).OfType(Of Button).Where(Function(b) b.Visible).Select(Function(b) b.Text).ToList()
            Assert.Subset(buttons.ToHashSet(), New HashSet(Of String)({"Session 1", "Session 2", "Final", "Heat 1", "Heat 2", "A-Final"}))
            Assert.Contains(AllControls(oss).OfType(Of Label), Function(l) l.Visible AndAlso l.Text = "Session 1, Heat 1")
            ' Each line shows its team on the left and on the right; every race, total and position box is empty.
            Assert.Equal(Heat1Teams.SelectMany(Function(t) {t, t}), ShownTexts(oss))
            Assert.True(AllControls(oss).OfType(Of NumbersOnlyTextBox).Count(Function(t) t.Visible AndAlso t.Text = "") >= 5 * 4)
            ' A line has one total box (for Totals Only) and one PP box, whatever the number of races.
            Assert.Equal(2, AllControls(oss.pnl_FormDataInfo).OfType(Of NumbersOnlyTextBox).Count(Function(t) t.Name = "1"))
            Assert.Equal({"Sack Race", "Hurdle Race", "Mug Race", "Pyramid Race", "Bending"},
                         Enumerable.Range(1, Comp.OsxNumRaces(1, 1)).Select(Function(r) Comp.OsxRaces(1, 1, r)))
            ' The third identification of the lines shows their hat colours.
            AllControls(oss).OfType(Of RadioButton).First(Function(r) r.Name = "3").PerformClick()
            Assert.Subset(ShownTexts(oss).ToHashSet(), New HashSet(Of String)({"Red", "Blue", "Yellow", "Green"}))
            Assert.True(Comp.FormIsSaved(5))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ScoreSheets_ClosedAndOpenedAgain_ShowSameHeat_AndFileHoldsSetUp()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            OpenScoreSheets(f).Close()
            Pump()
            Assert.Null(Frm(1, 5))
            Dim msgs As New List(Of String)
            Dim oss As frm_OSS = OpenScoreSheets(f, msgs)
            Assert.Empty(msgs)
            Assert.Contains(AllControls(oss).OfType(Of Label), Function(l) l.Visible AndAlso l.Text = "Session 1, Heat 1")
            Assert.Equal(Heat1Teams.SelectMany(Function(t) {t, t}), ShownTexts(oss))
            Dim success As Boolean
            xReadCompFile(TestCompFile, CC(1), success)
            Assert.True(success)
            Assert.True(Comp.FormIsSaved(5))
            Assert.Equal({2, 2, 1}, {Comp.OssNumHeats(1), Comp.OssNumHeats(2), Comp.OssNumHeats(3)})
            Assert.Equal(Heat1Teams, Enumerable.Range(1, 4).Select(Function(l) Comp.OssUnitName(1, 1, l)))
            Assert.Equal(HeatStatus.Active, Comp.OssHS(1, 1))
            Assert.Equal("Bending", Comp.OsxRaces(1, 1, 5))
        Finally
            f.Close()
        End Try
    End Sub

End Class
