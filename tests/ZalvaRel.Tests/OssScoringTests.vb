Imports ZalvaRel.M12

''' <summary>Scoring a competition on the score sheets, frm_OSS: results typed, races and heats closed, switches.</summary>
<Collection("UI")>
Public Class OssScoringTests

    ''' <summary>Opens Score Sheets for the first time, ticking the switches whose captions start with the given texts.</summary>
    Friend Shared Function OpenWithSwitches(f As frm_Start, ParamArray switches As String()) As frm_OSS
        WithDialogs(Sub()
                        f.M5.PerformClick()
                        Pump(1500)
                    End Sub,
                    handler:=Function(d)
                                 If TypeOf d Is frm_OSSswitches Then
                                     For Each c In AllControls(d).OfType(Of CheckBox).Where(Function(x) switches.Any(Function(s) x.Text.StartsWith(s)))
                                         c.Checked = True
                                     Next
                                 End If
                                 Return False
                             End Function)
        Return CType(Frm(1, 5), frm_OSS)
    End Function

    ''' <summary>The visible entry box of the score sheet with the given name ("race.line" for race results, "line" for totals).</summary>
    Friend Shared Function Box(oss As frm_OSS, name As String) As NumbersOnlyTextBox
        Return AllControls(oss.pnl_FormDataInfo).OfType(Of NumbersOnlyTextBox).First(Function(t) t.Visible AndAlso t.Name = name)
    End Function

    ''' <summary>Puts the cursor in the box and types text, as a user does.</summary>
    Private Shared Sub TypeInto(b As TextBox, text As String)
        b.Focus()
        b.Text = text
    End Sub

    ''' <summary>Types the keys one by one at the cursor, as the keyboard does: a key the box refuses is not inserted.</summary>
    Private Shared Sub TypeKeys(b As TextBox, keys As String)
        b.Focus()
        For Each ch As Char In keys
            Dim e As New KeyPressEventArgs(ch)
            GetType(NumbersOnlyTextBox).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {e})
            If Not e.Handled Then b.SelectedText = ch
        Next
    End Sub

    ''' <summary>A visible button of the score sheet, by name ("3" is Close Race of race 3) or by the start of its caption.</summary>
    Friend Shared Function SheetButton(oss As frm_OSS, nameOrText As String) As Button
        Return oss.pnl_FormDataInfo.Controls.OfType(Of Button).First(Function(b) b.Visible AndAlso (b.Name = nameOrText OrElse (b.Name = "" AndAlso b.Text.StartsWith(nameOrText))))
    End Function

    ''' <summary>Types the results of race r line by line and clicks its Close Race button; the dialogs get answer.</summary>
    Friend Shared Function FillRace(oss As frm_OSS, r As Integer, results As String(), Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        For l As Integer = 1 To results.Length
            TypeInto(Box(oss, r & "." & l), results(l - 1))
        Next
        Return WithDialogs(Sub() SheetButton(oss, CStr(r)).PerformClick(), answer)
    End Function

    ''' <summary>Clicks a session ("2") or heat ("1.2") button above the score sheet; the click takes the cursor out of the sheet, as a mouse click does.</summary>
    Friend Shared Sub Show(oss As frm_OSS, name As String)
        Dim button = oss.pnl_FormDataButtons.Controls.OfType(Of Button).First(Function(b) b.Name = name)
        button.Focus()
        button.PerformClick()
        Pump(100)
    End Sub

    ''' <summary>Clicks Close this Heat and writes CLOSE in the box that asks for it.</summary>
    Friend Shared Function CloseHeat(oss As frm_OSS) As List(Of String)
        Return ClickAndWrite(oss.btn_CloseHeat, "CLOSE")
    End Function

    ''' <summary>Clicks the button, writing word in the box of the dialog that asks for it.</summary>
    Friend Shared Function ClickAndWrite(b As Button, word As String) As List(Of String)
        Return WithDialogs(Sub() b.PerformClick(),
                           handler:=Function(d)
                                        Dim t = AllControls(d).OfType(Of TextBox).FirstOrDefault()
                                        If t IsNot Nothing Then t.Text = word
                                        Return False
                                    End Function)
    End Function

    ''' <summary>The texts of the visible, not empty boxes of line l of the sheet, left to right: team, results, sums, PP, total, CF, GT, position, team.</summary>
    Friend Shared Function LineTexts(oss As frm_OSS, l As Integer) As String
        Dim top As Integer = AllControls(oss.pnl_FormDataInfo).First(Function(t) t.Visible AndAlso t.GetType() Is GetType(TextBox) AndAlso t.Name = "1." & l).Top
        Return String.Join(" ", AllControls(oss.pnl_FormDataInfo).OfType(Of TextBox).Where(Function(t) t.Visible AndAlso t.Top = top AndAlso t.Text <> "") _
            .OrderBy(Function(t) t.Left).Select(Function(t) t.Text))
    End Function

    Friend Shared Function Captions(msgs As List(Of String)) As String()
        Return msgs.Select(Function(m) m.Split(":"c)(0)).ToArray()
    End Function

    ''' <summary>Reads the competition file into Comp, as the program does when it opens the competition.</summary>
    Friend Shared Sub ReadFile()
        Dim success As Boolean
        xReadCompFile(TestCompFile, CC(1), success)
        Assert.True(success)
    End Sub

    <Fact>
    Public Sub RaceResults_Typed_GiveTotalsPositionsCfAndGt_KeptAfterReopen()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' Session 1: the lines score 1, 2, 3 and 4 points in every race of both heats.
            For Each h In {1, 2}
                Show(oss, "1." & h)
                For r As Integer = 1 To 5
                    Assert.Equal({"Closing the race"}, Captions(FillRace(oss, r, {"1", "2", "3", "4"})))
                Next
                ' Each race column shows the points and their running sum; then total and position.
                If h = 1 Then
                    Assert.Equal("Norway 1 1 1 2 1 3 1 4 1 5 5 4 Norway", LineTexts(oss, 1))
                    Assert.Equal("Finland 4 4 4 8 4 12 4 16 4 20 20 1 Finland", LineTexts(oss, 4))
                End If
                Assert.Equal({"Closing this Heat"}, Captions(CloseHeat(oss)))
            Next
            Assert.Equal(HeatStatus.Active, Comp.OssHS(2, 1))
            ' Session 2 carries the totals of session 1 forward (CF) and adds them to its own (GT).
            Show(oss, "2")
            Assert.True(Comp.hasCF(2) AndAlso Comp.hasGT(2))
            Dim before = Enumerable.Range(1, 4).Select(Function(l) LineTexts(oss, l)).ToArray()
            FillRace(oss, 1, {"4", "3", "2", "1"})
            Dim after = Enumerable.Range(1, 4).Select(Function(l) LineTexts(oss, l)).ToArray()
            For l As Integer = 1 To 4
                Dim cf As Integer = CInt(Comp.OssCF(2, 1, l))
                Dim team As String = Comp.OssUnitName(2, 1, l)
                Assert.Equal($"{team} {cf} {team}", before(l - 1))
                Assert.Equal($"{team} {5 - l} {5 - l} {5 - l} {cf} {cf + 5 - l} {l} {team}", after(l - 1))
            Next
            oss.Close()
            Pump()
            oss = OssTests.OpenScoreSheets(f)
            Assert.Equal(after(0), LineTexts(oss, 1))
            ReadFile()
            Assert.Equal({"5", "10", "15", "20"}, Values(Function(l) Comp.OssTotal(1, 1, l)))
            Assert.Equal({"4", "3", "2", "1"}, Values(Function(l) Comp.OssPos(1, 1, l)))
            Assert.Equal({HeatStatus.Closed, HeatStatus.Closed, HeatStatus.Active}, {Comp.OssHS(1, 1), Comp.OssHS(1, 2), Comp.OssHS(2, 1)})
            Assert.Equal({RaceStatus.Closed, RaceStatus.Open}, {Comp.OssRS(2, 1, 1), Comp.OssRS(2, 1, 2)})
            Assert.Equal(Values(Function(l) CStr(CInt(Comp.OssCF(2, 1, l)) + 5 - l)), Values(Function(l) Comp.OssGT(2, 1, l)))
        Finally
            f.Close()
        End Try
    End Sub

    Friend Shared Function Values(get1 As Func(Of Integer, String)) As String()
        Return Enumerable.Range(1, 4).Select(get1).ToArray()
    End Function

    <Fact>
    Public Sub PenaltyPoints_UsePP_AreDeductedFromTheTotal_AndKept()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            FillRace(oss, 1, {"4", "3", "2", "1"})
            Dim msgs = WithDialogs(Sub()
                                       RaiseMouseDown(oss.chbox_UsePP)
                                       oss.chbox_UsePP.Checked = True
                                   End Sub)
            Assert.Equal({"Penalty Points activated"}, Captions(msgs))
            ' The penalty box of a line is the one named by its line number, right of the races.
            TypeInto(Box(oss, "1"), "2")
            Assert.Equal("Norway 4 4 2 2 2 Norway", LineTexts(oss, 1))
            Assert.Equal("Sweden 3 3 3 1 Sweden", LineTexts(oss, 2))
            Assert.True(Box(oss, "1").Focused)
            ' The column cannot be taken away while it holds penalty points.
            msgs = WithDialogs(Sub()
                                   RaiseMouseDown(oss.chbox_UsePP)
                                   oss.chbox_UsePP.Checked = False
                               End Sub)
            Assert.Equal({"Penalty Points error"}, Captions(msgs))
            Assert.True(oss.chbox_UsePP.Checked)
            ReadFile()
            Assert.True(Comp.OssUsePP(1, 1))
            Assert.Equal({"2", "", "", ""}, Values(Function(l) Comp.OssPP(1, 1, l)))
            Assert.Equal({"2", "3", "2", "1"}, Values(Function(l) Comp.OssTotal(1, 1, l)))
            Assert.Equal({"2", "1", "2", "4"}, Values(Function(l) Comp.OssPos(1, 1, l)))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>A mouse press on a check box, which the score sheet's switches wait for before they act on a change.</summary>
    Private Shared Sub RaiseMouseDown(c As Control)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
    End Sub

    <Fact>
    Public Sub TotalsOnly_TotalsTyped_GivePositions_AndTheHeatCloses()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OpenWithSwitches(f, "Totals only")
            Assert.True(oss.chbox_TotalsOnly.Checked)
            Assert.DoesNotContain(AllControls(oss.pnl_FormDataInfo).OfType(Of NumbersOnlyTextBox), Function(t) t.Visible AndAlso t.Name.Contains("."))
            Dim totals = {"10", "12", "8", "12"}
            For l As Integer = 1 To 4
                TypeKeys(Box(oss, CStr(l)), totals(l - 1))
            Next
            ' Typed totals start the session: Totals only can no longer be turned off.
            Assert.False(SwitchEnabled(oss, "Totals only"))
            Assert.Equal({"Closing All Races"}, Captions(WithDialogs(Sub() SheetButton(oss, "Close" & vbLf & "All").PerformClick())))
            Assert.Equal({"Norway 10 10 3 Norway", "Sweden 12 12 1 Sweden", "Denmark 8 8 4 Denmark", "Finland 12 12 1 Finland"},
                         Enumerable.Range(1, 4).Select(Function(l) LineTexts(oss, l)))
            Assert.Equal({"Closing this Heat"}, Captions(CloseHeat(oss)))
            ReadFile()
            Assert.True(Comp.TotalsOnly)
            Assert.Equal({HeatStatus.Closed, HeatStatus.Active}, {Comp.OssHS(1, 1), Comp.OssHS(1, 2)})
            Assert.Equal(totals, Values(Function(l) Comp.OssTRRE(1, 1, l)))
            Assert.Equal({"3", "1", "4", "1"}, Values(Function(l) Comp.OssPos(1, 1, l)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PositionMode_PositionsTyped_BecomePoints_WrongOnesRefused()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OpenWithSwitches(f, "Position mode")
            Assert.True(Comp.PosMode)
            ' Positions must start at 1 and go up by 1; equal positions are refused; the race stays open.
            Assert.Equal({"Invalid Positions"}, Captions(FillRace(oss, 1, {"2", "3", "4", "5"})))
            Assert.Equal({"Equal Positions"}, Captions(FillRace(oss, 1, {"1", "1", "3", "4"})))
            Assert.Equal({"All Positions Empty"}, Captions(FillRace(oss, 1, {"", "", "", ""})))
            Assert.Equal(RaceStatus.Open, Comp.OssRS(1, 1, 1))
            ' An empty position is a disqualification: 0 points once accepted.
            Assert.Equal({"Empty Positions", "Closing the race"}, Captions(FillRace(oss, 1, {"2", "", "1", "3"})))
            Assert.Equal({"3", "0", "4", "2"}, Values(Function(l) Box(oss, "1." & l).Text))
            Assert.Equal("Denmark 4 4 4 1 Denmark", LineTexts(oss, 3))
            ReadFile()
            Assert.Equal({"3", "0", "4", "2"}, Values(Function(l) Comp.OssRRE(1, 1, 1, l)))
            Assert.Equal(RaceStatus.Closed, Comp.OssRS(1, 1, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WrongEntries_AreRefusedOrCleaned()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' Letters are not taken; split points keep the decimal separator of the culture and the typing goes on after it.
            TypeKeys(Box(oss, "1.1"), "x3,5x")
            Assert.Equal("3.5", Box(oss, "1.1").Text)
            Assert.Equal("3.5", Comp.OssRRE(1, 1, 1, 1))
            ' Pasted text keeps only the number.
            TypeInto(Box(oss, "1.2"), "a2,5b")
            Assert.Equal("2.5", Comp.OssRRE(1, 1, 1, 2))
            ' A race with a line left empty is not closed.
            Assert.Equal({"Points are missing."}, Captions(FillRace(oss, 1, {"4", "3", "2", ""})))
            Assert.True(Box(oss, "1.4").Focused)
            ' Points that are not 4, 3, 2, 1 are questioned: Cancel keeps the race open, OK closes it.
            Assert.Equal({"Invalid points?"}, Captions(FillRace(oss, 1, {"4", "4", "2", "1"}, DialogResult.Cancel)))
            Assert.Equal(RaceStatus.Open, Comp.OssRS(1, 1, 1))
            Assert.Equal({"Invalid points?", "Closing the race"}, Captions(FillRace(oss, 1, {"4", "4", "2", "1"})))
            Assert.Equal(RaceStatus.Closed, Comp.OssRS(1, 1, 1))
            Assert.Equal({"1", "1", "3", "4"}, Values(Function(l) Comp.OssPos(1, 1, l)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ScoreSheet_ScrolledOrWheeled_IsPaintedAgain()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            Dim p As Panel = oss.pnl_FormDataInfo
            p.Size = New Size(300, 120)
            Pump()
            Dim paints As Integer = 0
            AddHandler p.Paint, Sub() paints += 1
            p.AutoScrollPosition = New Point(150, 0)
            Pump()
            paints = 0
            GetType(ScrollableControl).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(p, {New ScrollEventArgs(ScrollEventType.EndScroll, 150, ScrollOrientation.HorizontalScroll)})
            Pump()
            Assert.True(paints > 0)
            paints = 0
            GetType(Control).GetMethod("OnMouseWheel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(p, {New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120)})
            Pump()
            Assert.True(paints > 0)
        Finally
            f.Close()
        End Try
    End Sub

    Private Shared Function Heading(oss As frm_OSS) As String
        Return oss.pnl_FormDataInfo.Controls.OfType(Of Label).First().Text
    End Function

    Private Shared ReadOnly KeyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    <Fact>
    Public Sub Heat_ClosedWithoutResults_IsOpenedAgain_OneHeatOpenAtATime()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            Assert.Equal({"Heat will be Closed (1,1)"}, Captions(CloseHeat(oss)))
            Assert.True(oss.btn_OpenHeat.Visible)
            Show(oss, "1.2")
            Assert.Empty(WithDialogs(Sub() oss.btn_OpenHeat.PerformClick()))
            Assert.True(oss.btn_CloseHeat.Visible)
            Assert.False(Box(oss, "1.1").ReadOnly)
            ' Only one heat is open at a time.
            Show(oss, "1.1")
            Assert.Equal({"Open not Possible"}, Captions(WithDialogs(Sub() oss.btn_OpenHeat.PerformClick())))
            ' Once heat 2 is closed without results too, heat 1 can be opened again.
            Show(oss, "1.2")
            CloseHeat(oss)
            Show(oss, "1.1")
            Assert.Empty(WithDialogs(Sub() oss.btn_OpenHeat.PerformClick()))
            Assert.Equal("Heat is open", oss.pnl_FormDataInfo.Controls.OfType(Of Label).First(Function(l) l.ForeColor = Color.Green).Text)
            ReadFile()
            Assert.Equal({HeatStatus.Active, HeatStatus.NotOpenedYet}, {Comp.OssHS(1, 1), Comp.OssHS(1, 2)})
            Assert.Equal(RaceStatus.Open, Comp.OssRS(1, 1, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Heat_Sorted_ShowsItsLinesInPositionOrder_AndStaysSorted()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            For r As Integer = 1 To 5
                FillRace(oss, r, {"1", "2", "3", "4"})
            Next
            Assert.Equal({"Closing this Heat"}, Captions(CloseHeat(oss)))
            Assert.Equal({"Sorting this Heat"}, Captions(ClickAndWrite(oss.btn_SortHeat, "SORT")))
            Assert.Equal({"Finland", "Denmark", "Sweden", "Norway"}, Enumerable.Range(1, 4).Select(Function(l) LineTexts(oss, l).Split(" "c)(0)))
            Assert.Equal("Finland 4 4 4 8 4 12 4 16 4 20 20 1 Finland", LineTexts(oss, 1))
            Assert.False(oss.btn_SortHeat.Enabled)
            ReadFile()
            Assert.Equal(HeatStatus.ClosedSorted, Comp.OssHS(1, 1))
            Assert.Equal({"u4", "u3", "u2", "u1"}, Values(Function(l) Comp.OssDraw(1, 1, l)))
            Assert.Equal({"1", "2", "3", "4"}, Values(Function(l) Comp.OssPos(1, 1, l)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteAll_ClearsEveryResult_AndTheFirstHeatIsOpenAfterReopen()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            FillRace(oss, 1, {"1", "2", "3", "4"})
            FillRace(oss, 2, {"1", "2", "3", "4"})
            ' Only YES deletes.
            ClickAndWrite(oss.btn_DeleteAll, "No!")
            Assert.Equal("4", Comp.OssRRE(1, 1, 1, 4))
            Assert.Equal({"Do you want to delete ?"}, Captions(ClickAndWrite(oss.btn_DeleteAll, "YES")))
            Assert.DoesNotContain(AllControls(oss.pnl_FormDataInfo), Function(c) c.Visible)
            oss.Close()
            Pump()
            oss = OssTests.OpenScoreSheets(f)
            Assert.Equal("Session 1, Heat 1", Heading(oss))
            Assert.Equal("Norway Norway", LineTexts(oss, 1))
            Assert.False(Box(oss, "1.1").ReadOnly)
            ReadFile()
            Assert.Equal({"", "", "", ""}, Values(Function(l) Comp.OssRRE(1, 1, 1, l) & Comp.OssRRE(1, 1, 2, l) & Comp.OssTotal(1, 1, l) & Comp.OssPos(1, 1, l)))
            Assert.Equal({RaceStatus.Open, RaceStatus.NotOpenedYet}, {Comp.OssRS(1, 1, 1), Comp.OssRS(1, 1, 2)})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SessionsAndHeats_AreShownByTheirButtonsAndKeys()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            FillRace(oss, 1, {"1", "2", "3", "4"})
            Show(oss, "1.2")
            Assert.Equal("Session 1, Heat 2", Heading(oss))
            Show(oss, "3")
            Assert.Equal("A-Final", Heading(oss))
            Show(oss, "1")
            Assert.Equal("Session 1, Heat 1", Heading(oss))
            ' Right arrow on a session button goes to session 2.
            KeyDown.Invoke(oss.pnl_FormDataButtons.Controls.OfType(Of Button).First(Function(b) b.Name = "1"), {New KeyEventArgs(Keys.Right)})
            Assert.Equal("Session 2, Heat 1", Heading(oss))
            Show(oss, "1.1")
            ' Page Up gives the sheet the whole window, Page Down shows the control panel again.
            KeyDown.Invoke(oss, {New KeyEventArgs(Keys.PageUp)})
            Assert.False(oss.pnl_FormCtrl.Visible)
            KeyDown.Invoke(oss, {New KeyEventArgs(Keys.PageDown)})
            Assert.True(oss.pnl_FormCtrl.Visible)
            Assert.Equal({"ZalvaRel"}, Captions(WithDialogs(Sub() KeyDown.Invoke(oss, {New KeyEventArgs(Keys.F1)}))))
            ' F5 shows the results of the last race with all results.
            Assert.Equal({"View Results"}, Captions(WithDialogs(Sub() KeyDown.Invoke(oss, {New KeyEventArgs(Keys.F5)}))))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Clicks btn (Score Sheet Switches, or a switch of the form) and turns over the switches of the dialog whose captions start with the given texts.</summary>
    Friend Shared Function Switches(click As Action, answer As DialogResult, ParamArray turn As String()) As List(Of String)
        Return WithDialogs(click, answer,
                           Function(d)
                               If TypeOf d Is frm_OSSswitches Then
                                   For Each c In AllControls(d).OfType(Of CheckBox).Where(Function(x) turn.Any(Function(t) x.Text.StartsWith(t)))
                                       c.Checked = Not c.Checked
                                   Next
                               End If
                               Return False
                           End Function)
    End Function

    ''' <summary>Whether the switch of the dialog, opened by Score Sheet Switches, can be changed.</summary>
    Private Shared Function SwitchEnabled(oss As frm_OSS, caption As String) As Boolean
        Dim enabled As Boolean = True
        WithDialogs(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.Cancel,
                    Function(d)
                        enabled = AllControls(d).OfType(Of CheckBox).First(Function(c) c.Text.StartsWith(caption)).Enabled
                        Return False
                    End Function)
        Return enabled
    End Function

    <Fact>
    Public Sub Switches_SetByTheDialog_ShownOnTheForm_AndKept()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            Switches(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.OK, "Test mode", "Count back")
            Assert.True(oss.chbox_OSSTestMode.Checked AndAlso oss.chbox_CountBack.Checked AndAlso Not oss.chbox_PosMode.Checked)
            Assert.Equal(Color.Red, oss.chbox_OSSTestMode.ForeColor)
            ' Cancel changes nothing.
            Switches(Sub() oss.btn_OssSwitches.PerformClick(), DialogResult.Cancel, "Test mode")
            Assert.True(Comp.OSSTestMode)
            ' Test mode fills a heat and closes its races and the heat without questions.
            For Each h In {1, 2}
                Assert.Empty(WithDialogs(Sub() SheetButton(oss, "Fill All").PerformClick()))
                If h = 1 Then Assert.Equal("Finland 4 4 4 8 4 12 4 16 4 20 20 1 Finland", LineTexts(oss, 4))
                Assert.Empty(WithDialogs(Sub() oss.btn_CloseHeat.PerformClick()))
            Next
            Assert.Equal({HeatStatus.Closed, HeatStatus.Closed, HeatStatus.Active}, {Comp.OssHS(1, 1), Comp.OssHS(1, 2), Comp.OssHS(2, 1)})
            ' Once session 1 has results, Totals only can no longer be changed.
            Assert.False(SwitchEnabled(oss, "Totals only"))
            ' A click on a switch of the form opens the dialog, which decides.
            Assert.True(oss.chbox_PosMode.Enabled)
            Switches(Sub()
                         RaiseMouseDown(oss.chbox_PosMode)
                         oss.chbox_PosMode.Checked = True
                     End Sub, DialogResult.Cancel, "Position mode")
            Assert.False(oss.chbox_PosMode.Checked)
            Switches(Sub()
                         RaiseMouseDown(oss.chbox_PosMode)
                         oss.chbox_PosMode.Checked = True
                     End Sub, DialogResult.OK, "Position mode", "Test mode")
            Assert.True(oss.chbox_PosMode.Checked)
            Assert.False(oss.chbox_OSSTestMode.Checked)
            oss.Close()
            Pump()
            oss = OssTests.OpenScoreSheets(f)
            Assert.True(oss.chbox_PosMode.Checked AndAlso oss.chbox_CountBack.Checked AndAlso Not oss.chbox_OSSTestMode.Checked)
            ReadFile()
            Assert.True(Comp.PosMode AndAlso Comp.OSSCountBack AndAlso Not Comp.OSSTestMode AndAlso Not Comp.TotalsOnly)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SaveCloseAndHeader_SaveTheSheet_CloseIt_AndShowTheControls()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            Dim file As String = Path.Combine(spCompFolder, TestCompFile)
            Assert.True(oss.btn_Save.Visible AndAlso oss.btn_Close.Visible)
            ' Save and Force Save write the competition file, with the entry the cursor is still in.
            For Each save In {oss.btn_Save, oss.btn_ForceSave}
                TypeKeys(Box(oss, "1.1"), "4")
                IO.File.Delete(file)
                save.PerformClick()
                ReadFile()
                Assert.Equal("4", Comp.OssRRE(1, 1, 1, 1))
                Assert.True(Comp.FormIsSaved(5))
                TypeInto(Box(oss, "1.1"), "")
            Next
            ' Controls gives the sheet the whole window and back; a click on the competition's name, place or date shows the controls.
            oss.btn_Ctrl.PerformClick()
            Assert.False(oss.pnl_FormCtrl.Visible)
            oss.btn_Ctrl.PerformClick()
            Assert.True(oss.pnl_FormCtrl.Visible)
            For Each l In {oss.lbl_CompName, oss.lbl_CompPlaceDate}
                oss.btn_Ctrl.PerformClick()
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {EventArgs.Empty})
                Assert.True(oss.pnl_FormCtrl.Visible)
            Next
            ' Hide/Show Race Sums hides the sum boxes of the races, and a second click shows them again.
            Dim shown = Function() AllControls(oss.pnl_FormDataInfo).Count(Function(t) t.Visible)
            Dim all As Integer = shown()
            oss.btn_ToggleSums.PerformClick()
            Assert.Equal(all - 5 * 4, shown())
            oss.btn_ToggleSums.PerformClick()
            Assert.Equal(all, shown())
            TypeKeys(Box(oss, "1.1"), "3")
            oss.btn_Close.PerformClick()
            Pump()
            Assert.Null(Frm(1, 5))
            oss = OssTests.OpenScoreSheets(f)
            Assert.Equal("3", Box(oss, "1.1").Text)
        Finally
            f.Close()
        End Try
    End Sub

End Class
