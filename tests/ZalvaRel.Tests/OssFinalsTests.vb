Imports ZalvaRel.M12
Imports ZalvaRel.M14
Imports ZalvaRel.Tests.OssScoringTests

''' <summary>
''' Scoring a competition through to the finals on the score sheets, frm_OSS: the tie-breaks
''' before the semi-finals (TB1) and the finals (TB2), the tie-break in a final (TBeF), count
''' back, semi-finals by seeding or by draw, lower finals and two finals.
''' </summary>
<Collection("UI")>
Public Class OssFinalsTests

    ''' <summary>Opens the score sheets for the first time after setUp changed the competition, ticking the switches whose captions start with the given texts.</summary>
    Private Shared Function FirstOpen(f As frm_Start, setUp As Action, ParamArray switches As String()) As frm_OSS
        OpenTestComp(f)
        If setUp IsNot Nothing Then setUp()
        Return OpenWithSwitches(f, switches)
    End Function

    ''' <summary>
    ''' A semi-final before the final, as the first load's dialog then offers it: the semi-final
    ''' takes the final's place with heats of semiLines lines, the finals after it have heats of
    ''' finalLines lines and 5 races; lower finals when lower.
    ''' </summary>
    Private Shared Function SemiFinals(lower As Boolean, semiLines As Integer(), finalLines As Integer()) As Action
        Return Sub()
                   Comp.NumSemiFinals = 1 : Comp.LowerFinals = lower : Comp.NumRaces(4) = 5
                   For r As Integer = 1 To 5 : Comp.RaceName(4, r) = Comp.RaceName(3, r) : Next
                   For Each p In {New With {.s = 3, .lines = semiLines}, New With {.s = 4, .lines = finalLines}}
                       Comp.NumHeats(p.s) = p.lines.Length
                       For h As Integer = 1 To p.lines.Length : Comp.NumLines(p.s, h) = p.lines(h - 1) : Next
                   Next
               End Sub
    End Function

    ''' <summary>Shows heat h of part s, opens it when it waits to be opened, fills it with Fill All (test mode) and closes it.</summary>
    Private Shared Function PlayHeat(oss As frm_OSS, s As Integer, h As Integer) As List(Of String)
        Show(oss, s & "." & h)
        Dim m As New List(Of String)
        If oss.btn_OpenHeat.Visible Then m.AddRange(WithDialogs(Sub() oss.btn_OpenHeat.PerformClick()))
        m.AddRange(WithDialogs(Sub() SheetButton(oss, "Fill All").PerformClick()))
        m.AddRange(WithDialogs(Sub() oss.btn_CloseHeat.PerformClick()))
        Return m
    End Function

    ''' <summary>
    ''' Plays both sessions with Fill All. Their grand totals: Sweden 30, France 27, Denmark 26,
    ''' Finland 25, Ireland 25, Wales 24, Germany 24, Norway 19.
    ''' </summary>
    Private Shared Function PlaySessions(oss As frm_OSS) As String()
        Dim m As New List(Of String)
        For s As Integer = 1 To 2
            For h As Integer = 1 To 2 : m.AddRange(PlayHeat(oss, s, h)) : Next
        Next
        Return Captions(m)
    End Function

    ''' <summary>Clicks the button of tie-break panel p (1 before the semi-finals, 2 before the finals) and returns the panel.</summary>
    Private Shared Function ShowTieBreak(oss As frm_OSS, p As Integer) As Panel
        Dim buttons = oss.pnl_FormDataButtons.Controls.OfType(Of Button).Where(Function(b) b.Visible AndAlso b.Text = "Tie Break").OrderBy(Function(b) b.Left)
        Dim tbButton As Button = If(p = 1, buttons.First(), buttons.Last())
        tbButton.PerformClick()
        Return oss.pnl_FormData.Controls.OfType(Of Panel).First(Function(x) x.Visible AndAlso x.Controls.OfType(Of ComboBox).Any())
    End Function

    ''' <summary>The members of the tie-break panel as shown, one "position name points" a member, top to bottom.</summary>
    Private Shared Function Members(tb As Panel) As String()
        Return tb.Controls.OfType(Of ComboBox).OrderBy(Function(c) c.Top).Select(Function(c) String.Join(" ",
            {c.Text}.Concat(tb.Controls.OfType(Of Label).Where(Function(l) l.Top = c.Top).OrderBy(Function(l) l.Left).Select(Function(l) l.Text))).Trim()).ToArray()
    End Function

    ''' <summary>Chooses the positions of the members in their boxes, top to bottom, as a user picks them from the list.</summary>
    Private Shared Function SetPositions(tb As Panel, ParamArray positions As String()) As List(Of String)
        Return WithDialogs(Sub()
                               For Each x In tb.Controls.OfType(Of ComboBox).OrderBy(Function(c) c.Top).Zip(positions, Function(c, p) New With {c, p})
                                   x.c.Focus()
                                   x.c.SelectedIndex = x.c.Items.IndexOf(x.p)
                               Next
                           End Sub)
    End Function

    ''' <summary>Clicks Close this TB group, writing CLOSE where the dialog asks for it.</summary>
    Private Shared Function CloseGroup(tb As Panel) As String()
        Return Captions(ClickAndWrite(tb.Controls.OfType(Of Button).First(Function(b) b.Text.StartsWith("Close this TB group")), "CLOSE"))
    End Function

    ''' <summary>The teams of heat h of part s as the score sheet shows them, line by line.</summary>
    Private Shared Function Teams(oss As frm_OSS, s As Integer, h As Integer) As String()
        Show(oss, s & "." & h)
        Return Enumerable.Range(1, Comp.OssNumLines(s, h)).Select(Function(l) LineTexts(oss, l).Split(" "c)(0)).ToArray()
    End Function

    ''' <summary>The units drawn into heat h of part s, as the competition file holds them.</summary>
    Private Shared Function Drawn(s As Integer, h As Integer) As String()
        Return Enumerable.Range(1, Comp.OssNumLines(s, h)).Select(Function(l) Comp.OssDraw(s, h, l)).ToArray()
    End Function

    ''' <summary>Saves and closes the score sheets, opens them again and reads the competition file.</summary>
    Private Shared Function Reopen(f As frm_Start, oss As frm_OSS) As frm_OSS
        oss.btn_Save.PerformClick()
        oss.btn_Close.PerformClick()
        Pump()
        oss = OssTests.OpenScoreSheets(f)
        ReadFile()
        Return oss
    End Function

    <Fact>
    Public Sub TieBreakBeforeTheFinals_PositionsAndClose_PutTheWinnerInTheFinal()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, Nothing, "Test mode")
            Assert.Contains("Tie Break / Run Off!", PlaySessions(oss))
            Switches(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.OK, "Test mode")
            ' Finland and Ireland tie at 25 for the last line of the final, which waits for them.
            Assert.Equal("uTB", Comp.OssDraw(3, 1, 4))
            Dim tb As Panel = ShowTieBreak(oss, 2)
            Assert.Equal({"Finland 25", "Ireland 25"}, Members(tb))
            Assert.Empty(SetPositions(tb, "2", "1"))
            oss = Reopen(f, oss)
            tb = ShowTieBreak(oss, 2)
            Assert.Equal({"2 Finland 25", "1 Ireland 25"}, Members(tb))
            Assert.Equal({"Closing a Tie Break Group", "Please Note"}, CloseGroup(tb))
            Assert.Equal({"Sweden", "France", "Denmark", "Ireland"}, Teams(oss, 3, 1))
            oss = Reopen(f, oss)
            Assert.Equal({"Sweden", "France", "Denmark", "Ireland"}, Teams(oss, 3, 1))
            Assert.Equal({"1 Ireland 25", "2 Finland 25"}, Members(ShowTieBreak(oss, 2)))
            Assert.True(Comp.TB2_Status = TBStatus.Closed AndAlso Comp.TB2_Processed(1))
            Assert.Equal({"u2", "u6", "u3", "u7"}, Drawn(3, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TieBreakBeforeTheSemiFinals_PositionsAndClose_PutTheWinnerInTheSemiFinal()
        Dim f As frm_Start = StartProgram()
        Try
            ' Six teams go on to two semi-finals of three lines.
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {3, 3}, {4}), "Test mode")
            Assert.Contains("Tie Break / Run Off!", PlaySessions(oss))
            ' Wales and Germany tie at 24 for the sixth place.
            Assert.Equal({"u6", "u4", "uTB"}, Drawn(3, 2))
            Dim tb As Panel = ShowTieBreak(oss, 1)
            Assert.Equal({"Wales 24", "Germany 24"}, Members(tb))
            SetPositions(tb, "2", "1")
            Assert.Equal({"Please Note"}, CloseGroup(tb))
            Assert.Equal({"France", "Finland", "Germany"}, Teams(oss, 3, 2))
            oss = Reopen(f, oss)
            Assert.Equal({"France", "Finland", "Germany"}, Teams(oss, 3, 2))
            Assert.Equal({"1 Germany 24", "2 Wales 24"}, Members(ShowTieBreak(oss, 1)))
            Assert.True(Comp.TB1_Status = TBStatus.Closed AndAlso Not Comp.TB2_Exists)
            Assert.Equal({"u6", "u4", "u5"}, Drawn(3, 2))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TieBreakInTheFinal_PositionsDecide_TheFinalClosesOnlyWithThem()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, Nothing, "Test mode")
            PlaySessions(oss)
            Dim tb As Panel = ShowTieBreak(oss, 2)
            SetPositions(tb, "1", "2")
            CloseGroup(tb)
            Show(oss, "3.1")
            WithDialogs(Sub() oss.btn_OpenHeat.PerformClick())
            Switches(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.OK, "Test mode")
            ' Sweden and France both score 16 in the final.
            Dim results = {({"4", "3", "2", "1"}), ({"3", "4", "2", "1"}), ({"4", "3", "2", "1"}), ({"3", "4", "2", "1"}), ({"2", "2", "4", "1"})}
            Dim msgs As New List(Of String)
            For r As Integer = 1 To 5 : msgs.AddRange(FillRace(oss, r, results(r - 1))) : Next
            Assert.Equal("Tie-Break in Final", Captions(msgs).Last())
            Dim boxes = AllControls(oss.pnl_FormDataInfo).OfType(Of ComboBox).Where(Function(c) c.Visible).ToList()
            Assert.Equal({"1", "2"}, boxes.Select(Function(c) c.Name))
            Assert.Equal({"Close not Possible (TBeF) (3,1)"}, Captions(CloseHeat(oss)))
            For Each c In boxes
                c.Focus()
                c.SelectedIndex = c.Items.IndexOf(If(c.Name = "1", "2", "1"))
            Next
            Assert.Equal({"Sweden 4 4 3 7 4 11 3 14 2 16 16 2 Sweden", "France 3 3 4 7 3 10 4 14 2 16 16 1 France"}, {LineTexts(oss, 1), LineTexts(oss, 2)})
            Assert.Equal({"Closing this Heat", "Using TBeF values to Resolve the Final Summaries (S3 H1)"}, Captions(CloseHeat(oss)))
            WithDialogs(Sub() oss.btn_PrintFinals1.PerformClick())
            Assert.Equal({"1) France 16", "2) Sweden 16", "3) Denmark 12", "4) Finland 5"}, OssPrintTests.PdfLines("Results Finals").Skip(2).Take(4))
            oss = Reopen(f, oss)
            Assert.Equal({"2", "1", "", ""}, Enumerable.Range(1, 4).Select(Function(l) Comp.TBeFPos(1, l)))
            Assert.Equal({"2", "1", "3", "4"}, Enumerable.Range(1, 4).Select(Function(l) Comp.OssPos(3, 1, l)))
            Assert.Equal(HeatStatus.Closed, Comp.OssHS(3, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CountBack_On_FillsTheTieBreakPositions_TheGroupIsClosedByHand()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, Nothing, "Test mode", "Count back")
            Assert.Equal("Count Back Succeeded.", PlaySessions(oss).Last())
            ' Finland won 5 races of the sessions, Ireland 2.
            Dim tb As Panel = ShowTieBreak(oss, 2)
            Assert.Equal({"1 Finland 25", "2 Ireland 25"}, Members(tb))
            Assert.Equal("uTB", Comp.OssDraw(3, 1, 4))
            CloseGroup(tb)
            Assert.Equal({"Sweden", "France", "Denmark", "Finland"}, Teams(oss, 3, 1))
            oss = Reopen(f, oss)
            Assert.Equal({"1", "2"}, {Comp.TB2_Pos(1, 1), Comp.TB2_Pos(1, 2)})
            Assert.Equal("u4", Comp.OssDraw(3, 1, 4))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SemiFinalsBySeeding_ThroughToTheLastFinal()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {4, 4}, {4}), "Test mode")
            Assert.True(oss.rbtn_SFSeeding.Checked)
            PlaySessions(oss)
            ' The ranking is dealt out over the heats: places 1, 3, 5, 7 and 2, 4, 6, 8.
            Assert.Equal({"Sweden", "Denmark", "Ireland", "Germany"}, Teams(oss, 3, 1))
            Assert.Equal({"France", "Finland", "Wales", "Norway"}, Teams(oss, 3, 2))
            PlayHeat(oss, 3, 1)
            PlayHeat(oss, 3, 2)
            ' The four best of the semi-finals go on: 20, 15, 14 and 13 points.
            Assert.Equal({"Germany", "Ireland", "Norway", "Wales"}, Teams(oss, 4, 1))
            PlayHeat(oss, 4, 1)
            Assert.Equal("Wales 4 4 4 8 4 12 4 16 4 20 20 1 Wales", LineTexts(oss, 4))
            oss = Reopen(f, oss)
            Assert.Equal({"u5", "u7", "u1", "u8"}, Drawn(4, 1))
            Assert.Equal({"4", "3", "2", "1"}, Enumerable.Range(1, 4).Select(Function(l) Comp.OssPos(4, 1, l)))
            Assert.Equal({HeatStatus.Closed, HeatStatus.Closed, HeatStatus.Closed}, {Comp.OssHS(3, 1), Comp.OssHS(3, 2), Comp.OssHS(4, 1)})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SemiFinalsByDraw_TheQualifiersAreDrawnIntoTheHeats()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {4, 4}, {4}), "Test mode")
            oss.rbtn_SFDraw.PerformClick()
            PlaySessions(oss)
            Dim units = Drawn(3, 1).Concat(Drawn(3, 2)).ToArray()
            ' Every team is drawn once; the seeding's order comes out by chance once in 40320 draws.
            Assert.Equal({"u1", "u2", "u3", "u4", "u5", "u6", "u7", "u8"}, units.OrderBy(Function(u) u))
            Assert.NotEqual({"u2", "u3", "u7", "u5", "u6", "u4", "u8", "u1"}, units)
            Dim shown = Teams(oss, 3, 1).Concat(Teams(oss, 3, 2)).ToArray()
            oss = Reopen(f, oss)
            Assert.True(oss.rbtn_SFDraw.Checked)
            Assert.Equal(SFPopulationMethod.Draw, CType(Comp.SFPopMethod, SFPopulationMethod))
            Assert.Equal(shown, Teams(oss, 3, 1).Concat(Teams(oss, 3, 2)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SemiFinalsByDraw_ClosingTheTieBreak_KeepsTheDrawnLines_TheWinnerTakesThePlaceholder()
        Dim f As frm_Start = StartProgram()
        Try
            ' Six teams go on to two semi-finals of three lines; Wales and Germany tie for the sixth place.
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {3, 3}, {4}), "Test mode")
            oss.rbtn_SFDraw.PerformClick()
            PlaySessions(oss)
            Dim units = Drawn(3, 1).Concat(Drawn(3, 2)).ToArray()
            Assert.Equal({"u2", "u3", "u4", "u6", "u7", "uTB"}, units.OrderBy(Function(u) u))
            Dim tb As Panel = ShowTieBreak(oss, 1)
            SetPositions(tb, "2", "1")
            CloseGroup(tb)
            ' Germany (u5) wins the tie-break and takes the placeholder's line; the others stay where they were drawn.
            Dim expected = units.Select(Function(u) If(u = "uTB", "u5", u)).ToArray()
            Assert.Equal(expected, Drawn(3, 1).Concat(Drawn(3, 2)))
            oss = Reopen(f, oss)
            Assert.Equal(expected, Drawn(3, 1).Concat(Drawn(3, 2)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LowerFinals_BFinalFromTheSemiFinals_CFinalFromTheSessions()
        Dim f As frm_Start = StartProgram()
        Try
            ' Six go on to the semi-finals; the A final takes their best four, the B final the
            ' other two, the C final the two left out after the sessions.
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(True, {3, 3}, {4, 2, 2}), "Test mode")
            Assert.True(Comp.LowerFinals)
            PlaySessions(oss)
            Dim tb As Panel = ShowTieBreak(oss, 1)
            SetPositions(tb, "2", "1")
            CloseGroup(tb)
            Assert.Equal({"Wales", "Norway"}, Teams(oss, 4, 3))
            PlayHeat(oss, 3, 1)
            PlayHeat(oss, 3, 2)
            Assert.Equal({"Ireland", "Finland", "Denmark", "Germany"}, Teams(oss, 4, 1))
            ' The B final keeps the semi-final points of its teams and is closed with them.
            Assert.Equal({"France", "Sweden"}, Teams(oss, 4, 2))
            Assert.Equal({"France 1 1 2 3 3 6 1 7 2 9 9 1 France", "Sweden 1 1 1 2 1 3 1 4 1 5 5 2 Sweden"}, {LineTexts(oss, 1), LineTexts(oss, 2)})
            PlayHeat(oss, 4, 1)
            PlayHeat(oss, 4, 3)
            oss = Reopen(f, oss)
            Assert.Equal({"u6", "u2"}, Drawn(4, 2))
            Assert.Equal({"u8", "u1"}, Drawn(4, 3))
            Assert.Equal({HeatStatus.Closed, HeatStatus.ClosedSorted, HeatStatus.Closed}, {Comp.OssHS(4, 1), Comp.OssHS(4, 2), Comp.OssHS(4, 3)})
            Assert.Equal({"2", "1"}, {Comp.OssPos(4, 3, 1), Comp.OssPos(4, 3, 2)})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TwoFinals_TheSecondCarriesTheFirstForward()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, Sub()
                                                  Comp.NumFinals = 2 : Comp.NumHeats(4) = 1 : Comp.NumLines(4, 1) = 4 : Comp.NumRaces(4) = 5
                                                  For r As Integer = 1 To 5 : Comp.RaceName(4, r) = Comp.RaceName(3, r) : Next
                                              End Sub, "Test mode")
            PlaySessions(oss)
            Dim tb As Panel = ShowTieBreak(oss, 2)
            SetPositions(tb, "2", "1")
            CloseGroup(tb)
            Assert.Equal({"Sweden", "France", "Denmark", "Ireland"}, Teams(oss, 4, 1))
            PlayHeat(oss, 3, 1)
            Assert.Empty(PlayHeat(oss, 4, 1))
            ' Each line: the second final's points, its total, the first final's total and their sum.
            Assert.Equal("Ireland 4 4 4 8 4 12 4 16 4 20 20 20 40 1 Ireland", LineTexts(oss, 4))
            oss = Reopen(f, oss)
            Assert.Equal({"5", "10", "15", "20"}, Enumerable.Range(1, 4).Select(Function(l) Comp.OssCF(4, 1, l)))
            Assert.Equal({"10", "20", "30", "40"}, Enumerable.Range(1, 4).Select(Function(l) Comp.OssGT(4, 1, l)))
            Assert.Equal(HeatStatus.Closed, Comp.OssHS(4, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TieBreakPositions_RepeatedOrMissingAreRefused_TheGroupIsOrderedByThem()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = FirstOpen(f, Nothing, "Test mode")
            PlaySessions(oss)
            Dim tb As Panel = ShowTieBreak(oss, 2)
            Assert.Equal({"The position 1 is already in use!"}, SetPositions(tb, "1", "1").Select(Function(m) m.Split(":"c)(1).Trim()))
            Assert.Equal({"1 Finland 25", "Ireland 25"}, Members(tb))
            Assert.Equal({"ZalvaRel"}, CloseGroup(tb))
            Assert.Equal(TBStatus.Active, Comp.TB2_Status)
            SetPositions(tb, "2", "1")
            CloseGroup(tb)
            ' Closed, the group lists its members in the order of their positions and takes no more changes.
            Assert.Equal({"1 Ireland 25", "2 Finland 25"}, Members(tb))
            Assert.DoesNotContain(tb.Controls.Cast(Of Control).Where(Function(c) TypeOf c Is ComboBox OrElse c.Text.StartsWith("Close this")), Function(c) c.Enabled)
            Assert.Equal({"Closed", "Closed"}, tb.Controls.OfType(Of Label).Where(Function(l) l.Text = "Closed" OrElse l.Text = "Open").Select(Function(l) l.Text))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CountBack_DecidesOnTheMostFirstPlaces_ThenTheMostSecondPlaces()
        Dim f As frm_Start = StartProgram()
        Try
            ' Two semi-finals of three lines, a final of three lines.
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {3, 3}, {3}), "Test mode", "Count back")
            PlaySessions(oss)
            ' Before the semi-finals Wales and Germany each won 2 races; Germany was second 3 times, Wales once.
            Dim tb As Panel = ShowTieBreak(oss, 1)
            Assert.Equal({"1 Germany 24", "2 Wales 24"}, Members(tb))
            CloseGroup(tb)
            PlayHeat(oss, 3, 1)
            ' Before the final Germany won 2 races of its semi-final, Denmark none.
            Assert.Equal("Count Back Succeeded.", Captions(PlayHeat(oss, 3, 2)).Last())
            tb = ShowTieBreak(oss, 2)
            Assert.Equal({"1 Germany 10", "2 Denmark 10"}, Members(tb))
            CloseGroup(tb)
            Assert.Equal({"Ireland", "Finland", "Germany"}, Teams(oss, 4, 1))
            ' In the final (count back of its tie as the test parameter tpTB0 allows) Ireland won 2 races, Finland none.
            tpTB0 = True
            WithDialogs(Sub() oss.btn_OpenHeat.PerformClick())
            Switches(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.OK, "Test mode")
            Dim results = {({"3", "2", "1"}), ({"3", "2", "1"}), ({"1", "2", "3"}), ({"1", "2", "3"}), ({"2", "2", "3"})}
            For r As Integer = 1 To 5 : FillRace(oss, r, results(r - 1)) : Next
            Assert.Equal({"1", "2", ""}, Enumerable.Range(1, 3).Select(Function(l) Comp.TBeFPos(1, l)))
            Assert.Equal({"Ireland 3 3 3 6 1 7 1 8 2 10 10 2 Ireland", "Finland 2 2 2 4 2 6 2 8 2 10 10 3 Finland"}, {LineTexts(oss, 1), LineTexts(oss, 2)})
            CloseHeat(oss)
            ReadFile()
            Assert.Equal({"2", "3", "1"}, Enumerable.Range(1, 3).Select(Function(l) Comp.OssPos(4, 1, l)))
        Finally
            tpTB0 = False
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SemiFinalPopulation_SeedingDealsTheRankingOverTheHeats_DrawTakesTheSameTeamsByLot()
        Dim f As frm_Start = StartProgram()
        Try
            ' Five go on to two semi-finals of three and two lines.
            Dim oss As frm_OSS = FirstOpen(f, SemiFinals(False, {3, 2}, {4}), "Test mode")
            PlaySessions(oss)
            Assert.Equal({"Sweden", "Denmark", "Ireland"}, Teams(oss, 3, 1))
            Assert.Equal({"France", "Finland"}, Teams(oss, 3, 2))
            ' Configure (Semi-)Finals fills the semi-finals again by the method chosen.
            For Each method In {oss.rbtn_SFDraw, oss.rbtn_SFSeeding}
                method.PerformClick()
                Assert.Contains("Tie-Break and (Semi)-Finals are Reset", Captions(WithDialogs(Sub() oss.btn_ConfirmSemiAndFinals.PerformClick())))
                Dim units = Drawn(3, 1).Concat(Drawn(3, 2))
                Assert.Equal({"u2", "u3", "u4", "u6", "u7"}, units.OrderBy(Function(u) u))
                If method Is oss.rbtn_SFSeeding Then Assert.Equal({"u2", "u3", "u7", "u6", "u4"}, units)
            Next
        Finally
            f.Close()
        End Try
    End Sub

End Class
