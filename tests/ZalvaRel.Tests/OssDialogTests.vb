Imports ZalvaRel.M12
Imports S = ZalvaRel.Tests.OssScoringTests

''' <summary>The dialogs of the score sheets, frm_OSS: heat times and arenas, hat colours, corrections, writer help and results.</summary>
<Collection("UI")>
Public Class OssDialogTests

    ''' <summary>Fills the five races of heat h of session 1, the lines scoring 1, 2, 3 and 4 points, and closes it.</summary>
    Private Shared Sub FillAndCloseHeat(oss As frm_OSS, Optional h As Integer = 1)
        ' The heat is addressed as "session.heat", so h = 2 shows "1.2".
        S.Show(oss, "1." & h)
        For r As Integer = 1 To 5
            S.FillRace(oss, r, {"1", "2", "3", "4"})
        Next
        ' Closing comes only after all five races are filled.
        S.CloseHeat(oss)
    End Sub

    ''' <summary>Clicks b; a dialog of type T is given to act, the others get OK (answer for T).</summary>
    Private Shared Function InDialog(Of T As Form)(b As Button, act As Action(Of T), Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        ' The handler returns True only after it has answered a T itself; for any other form it
        ' returns False, leaving that form to WithDialogs.
        Return WithDialogs(Sub() b.PerformClick(),
                           handler:=Function(d)
                                        If TypeOf d IsNot T Then Return False
                                        act(CType(d, T))
                                        ' Press comes after act so the dialog is still open while
                                        ' act changes its controls.
                                        Press(d, answer)
                                        Return True
                                    End Function)
    End Function

    ''' <summary>The weekday, time and arena each row of the Time and Arena dialog shows: the defaults, then the heats.</summary>
    Private Shared Function TimeArenaRows(d As frm_TimeArena) As String()
        ' Rows are matched by index: the i-th combo box, time picker and arena box are taken as
        ' one row, so this relies on AllControls listing them in the same row order.
        Dim days = AllControls(d).OfType(Of ComboBox).ToList(), times = AllControls(d).OfType(Of DateTimePicker).ToList()
        ' A DateTimePicker can hold a TextBox of its own; excluding those leaves only the arena
        ' boxes.
        Dim arenas = AllControls(d).OfType(Of TextBox).Where(Function(t) TypeOf t.Parent IsNot DateTimePicker).ToList()
        ' A set row reads "Saturday 10:30 Main Arena"; an unset one reads " 09:00 ", with an empty
        ' weekday and arena.
        Return Enumerable.Range(0, days.Count).Select(Function(i) $"{days(i).Text} {times(i).Value:HH:mm} {arenas(i).Text}").ToArray()
    End Function

    <Fact>
    Public Sub TimeAndArena_SetForTheHeats_KeptInTheFile()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' The first row holds the defaults; Apply copies them to the heat rows. The last arena
            ' box is typed only after Apply, so Apply cannot overwrite "Arena 2".
            Dim msgs = InDialog(Of frm_TimeArena)(oss.btn_ConfAddHeatInfo,
                                                  Sub(d)
                                                      AllControls(d).OfType(Of ComboBox).First().Text = "Saturday"
                                                      AllControls(d).OfType(Of DateTimePicker).First().Value = Today.AddHours(10.5)
                                                      AllControls(d).OfType(Of TextBox).First().Text = "Main Arena"
                                                      AllControls(d).OfType(Of Button).First(Function(b) b.Text.StartsWith("Apply")).PerformClick()
                                                      AllControls(d).OfType(Of TextBox).Last().Text = "Arena 2"
                                                  End Sub)
            ' Two captions appear: the dialog itself and the question whether to save, which is
            ' answered OK.
            Assert.Equal({"Configure Start Time and Arena", "Configure Start Time and Arena"}, S.Captions(msgs))
            Dim rows As String() = Nothing
            ' The dialog is opened again with Cancel only to read its rows, so the file stays as
            ' saved.
            InDialog(Of frm_TimeArena)(oss.btn_ConfAddHeatInfo, Sub(d) rows = TimeArenaRows(d), DialogResult.Cancel)
            ' The defaults, the four heats of the sessions and the final.
            Assert.Equal(6, rows.Length)
            ' Row 2 is a heat row that got the defaults through Apply; row 5, the final, keeps its
            ' own arena.
            Assert.Equal("Saturday 10:30 Main Arena", rows(2))
            Assert.Equal("Saturday 10:30 Arena 2", rows(5))
            ' The competition is read back from the file, so the asserts below check what was
            ' saved rather than what the dialog still holds.
            S.ReadFile()
            Assert.Equal({"Saturday", "10:30", "Main Arena"}, {Comp.DefaultStartWeekday, Comp.DefaultStartTime.ToString("HH:mm"), Comp.DefaultArena})
            Assert.Equal({"Saturday", "10:30", "Main Arena"}, {Comp.HeatStartWeekday(2, 2), Comp.HeatStartTime(2, 2).ToString("HH:mm"), Comp.HeatArena(2, 2)})
            ' Part 3, heat 1 is the final, the last row of the dialog.
            Assert.Equal("Arena 2", Comp.HeatArena(3, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HatColours_Changed_ShowOnTheSheet_AndKept()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' Hat Colours: line 1 is changed to Orange through its Change button.
            WithDialogs(Sub() oss.btn_ConfHatColor.PerformClick(),
                        handler:=Function(d)
                                     ' Change opens frm_PreDefCols over frm_ConfHatCols. Both
                                     ' branches return False, so WithDialogs answers each of them.
                                     If TypeOf d Is frm_ConfHatCols Then
                                         AllControls(d).OfType(Of Button).First(Function(b) b.Text.StartsWith("Change")).PerformClick()
                                     ElseIf TypeOf d Is frm_PreDefCols Then
                                         AllControls(d).OfType(Of ListBox).First().SelectedItem = "Orange"
                                     End If
                                     Return False
                                 End Function)
            ' A click on the hat colour of line 2 on the sheet chooses Black for it.
            AllControls(oss).OfType(Of RadioButton).First(Function(r) r.Name = "3").PerformClick()
            Dim hat2 = AllControls(oss.pnl_FormDataInfo).OfType(Of TextBox).First(Function(t) t.Visible AndAlso t.Name = "2" AndAlso t.Text = "Blue")
            ' TextBox has no PerformClick and OnClick is protected, so reflection is used to raise
            ' Click on the hat box.
            WithDialogs(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(hat2, {EventArgs.Empty}),
                        handler:=Function(d)
                                     ' No type check is made here; the colour list is the only
                                     ' dialog this click is expected to open.
                                     AllControls(d).OfType(Of ListBox).First().SelectedItem = "Black"
                                     Return False
                                 End Function)
            ' The hat colour shows at both ends of a line, for example "Orange Norway Norway
            ' Orange".
            Assert.Equal({"Orange Norway Norway Orange", "Black Sweden Sweden Black"}, {S.LineTexts(oss, 1), S.LineTexts(oss, 2)})
            ' Colours are compared by ToArgb, because Color equality also compares how a colour
            ' was named, not only its value.
            Assert.Contains(AllControls(oss.pnl_FormDataInfo), Function(t) t.Visible AndAlso t.Name = "2" AndAlso t.BackColor.ToArgb() = Color.Black.ToArgb())
            oss.Close()
            ' Pump lets the closing form finish before the sheets are opened again, so the
            ' reopened sheet shows what was stored.
            Pump()
            oss = OssTests.OpenScoreSheets(f)
            AllControls(oss).OfType(Of RadioButton).First(Function(r) r.Name = "3").PerformClick()
            Assert.Equal({"Orange Norway Norway Orange", "Black Sweden Sweden Black"}, {S.LineTexts(oss, 1), S.LineTexts(oss, 2)})
            S.ReadFile()
            Assert.Equal({"Orange", "Black", "Yellow"}, {Comp.OSSTPIHatColName(1), Comp.OSSTPIHatColName(2), Comp.OSSTPIHatColName(3)})
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Opens Score Sheet Corrections, chooses the heat (an item of its list) and sets the cells (row, column, value); Save.</summary>
    Private Shared Function Correct(oss As frm_OSS, heat As Integer, ParamArray cells As Object()()) As List(Of String)
        Return InDialog(Of frm_ChOss0)(oss.btn_ScoreSheetCorrections,
                                       Sub(d)
                                           ' SelectedIndex counts from zero: 0 is the first heat
                                           ' in the list.
                                           AllControls(d).OfType(Of ComboBox).First().SelectedIndex = heat
                                           Dim g = AllControls(d).OfType(Of DataGridView).First()
                                           For Each c In cells
                                               ' Each cell is given as (row, column, value); the
                                               ' value is written as given, usually a string.
                                               g.Rows(CInt(c(0))).Cells(CInt(c(1))).Value = c(2)
                                           Next
                                       End Sub)
    End Function

    <Fact>
    Public Sub Corrections_OfAClosedHeat_ChangeTotalsAndPositions_AndTheFile()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            FillAndCloseHeat(oss)
            ' Norway gets 4 points in races 1 and 2 instead of 1: 11 points, before Sweden.
            Correct(oss, 0, {0, 2, "4"}, {0, 3, "4"})
            S.Show(oss, "1.1")
            ' Each race shows its points and the running total, then come the heat total 11 and
            ' the position 3.
            Assert.Equal("Norway 4 4 4 8 1 9 1 10 1 11 11 3 Norway", S.LineTexts(oss, 1))
            Assert.Equal("Sweden 2 2 2 4 2 6 2 8 2 10 10 4 Sweden", S.LineTexts(oss, 2))
            oss.Close()
            Pump()
            oss = OssTests.OpenScoreSheets(f)
            S.Show(oss, "1.1")
            Assert.Equal("Norway 4 4 4 8 1 9 1 10 1 11 11 3 Norway", S.LineTexts(oss, 1))
            S.ReadFile()
            ' Totals 11, 10, 15, 20 give positions 3, 4, 2, 1: a correction ranks the lines again.
            Assert.Equal({"11", "10", "15", "20"}, S.Values(Function(l) Comp.OssTotal(1, 1, l)))
            Assert.Equal({"3", "4", "2", "1"}, S.Values(Function(l) Comp.OssPos(1, 1, l)))
            ' A correction leaves the heat Closed.
            Assert.Equal(HeatStatus.Closed, Comp.OssHS(1, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WriterHelpAndViewResults_ShowTheirDialogs()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' The caption is matched exactly as the program shows it, spelling included.
            Assert.Equal({"Writers help not awailable..."}, S.Captions(WithDialogs(Sub() oss.btn_WriterHelp.PerformClick())))
            S.FillRace(oss, 1, {"1", "2", "3", "4"})
            ' After two races the totals are 1+4 = 5, 2+2 = 4, 3+1 = 4 and 4+3 = 7.
            S.FillRace(oss, 2, {"4", "2", "1", "3"})
            Dim rows As String() = Nothing
            Dim msgs = InDialog(Of frm_Pres)(S.SheetButton(oss, "View"),
                                             Sub(d) rows = AllControls(d).OfType(Of ListView).First().Items.Cast(Of ListViewItem) _
                                                 .Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text))).ToArray())
            ' The results after race 2: position, team, points in race 2 and total, best first; equal totals share a position.
            Assert.Equal({"View Results: Session 1, Heat 1, Race 2  Close"}, msgs)
            ' Finland leads with 7, Norway has 5, and Sweden and Denmark share position 3 at 4.
            Assert.Equal({"1 Finland 3 7", "2 Norway 4 5", "3 Sweden 2 4", "3 Denmark 1 4"}, rows)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Corrections_Cancelled_ChangeNothing_PenaltiesAndNamesCarryToTheNextSession()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            FillAndCloseHeat(oss)
            FillAndCloseHeat(oss, 2)
            Dim finland = Comp.OssDraw(1, 1, 4)
            ' Finland's line is searched across both heats of session 2; Single fails unless it
            ' appears exactly once. OssCF there is the figure carried over from session 1.
            Dim cf As Func(Of String) = Function() Enumerable.Range(1, 2).SelectMany(Function(h) Enumerable.Range(1, 4).Where(Function(l) Comp.OssDraw(2, h, l) = finland).Select(Function(l) Comp.OssCF(2, h, l))).Single()
            Assert.Equal("20", cf())
            ' Cancel leaves the results as they were.
            InDialog(Of frm_ChOss0)(oss.btn_ScoreSheetCorrections,
                                    Sub(d)
                                        AllControls(d).OfType(Of ComboBox).First().SelectedIndex = 0
                                        ' This edit is made and then discarded by Cancel, so the
                                        ' totals stay 5, 10, 15, 20.
                                        AllControls(d).OfType(Of DataGridView).First().Rows(3).Cells(2).Value = "1"
                                    End Sub, DialogResult.Cancel)
            Assert.Equal({"5", "10", "15", "20"}, S.Values(Function(l) Comp.OssTotal(1, 1, l)))
            ' 3 penalty points for Finland in heat 1 and a new name for Norway, then Save.
            Correct(oss, 0, {3, 7, "3"}, {0, 1, "Norge"})
            S.ReadFile()
            ' Entering a penalty switches on the penalty flag of the heat.
            Assert.True(Comp.OssUsePP(1, 1))
            Assert.Equal({"5", "10", "15", "17"}, S.Values(Function(l) Comp.OssTotal(1, 1, l)))
            ' The carried figure in session 2 follows the penalty: 20 - 3 = 17.
            Assert.Equal("17", cf())
            Assert.Equal("Norge", Comp.OssUnitName(1, 1, 1))
            S.Show(oss, "1.1")
            Assert.Equal("Norge 1 1 1 2 1 3 1 4 1 5 5 4 Norge", S.LineTexts(oss, 1))
            ' Finland's line reads: race pairs, total 20, penalty 3, net 17, position 1.
            Assert.Equal("Finland 4 4 4 8 4 12 4 16 4 20 3 17 1 Finland", S.LineTexts(oss, 4))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TimeAndArena_UnsetShowNine_CancelKeepsThem()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            Dim rows As String() = Nothing
            ' Cancel in the dialog, or at the question whether to save, changes nothing.
            For Each a In {({DialogResult.Cancel, DialogResult.OK}), ({DialogResult.OK, DialogResult.Cancel})}
                WithDialogs(Sub() oss.btn_ConfAddHeatInfo.PerformClick(), a(1),
                            Function(d)
                                If TypeOf d IsNot frm_TimeArena Then Return False
                                rows = TimeArenaRows(CType(d, frm_TimeArena))
                                AllControls(d).OfType(Of TextBox).Last().Text = "Arena 2"
                                Press(d, a(0))
                                Return True
                            End Function)
                ' Rows are read before the edit, so in the second run they are still unset,
                ' showing that the first run saved nothing.
                Assert.Equal(Enumerable.Repeat(" 09:00 ", 6), rows)
                ' The final's arena is still empty in the file.
                Assert.Equal("", Comp.HeatArena(3, 1))
            Next
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HatColours_CancelKeepsThem_PredefinedSequenceRestoresThem()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim oss As frm_OSS = OssTests.OpenScoreSheets(f)
            ' Returning False for frm_ConfHatCols leaves it to answer; seq also clicks the button
            ' starting "Use" after the change.
            Dim change = Function(answer As DialogResult, seq As Boolean) WithDialogs(
                Sub() oss.btn_ConfHatColor.PerformClick(), answer,
                Function(d)
                    If TypeOf d Is frm_ConfHatCols Then
                        AllControls(d).OfType(Of Button).First(Function(b) b.Text.StartsWith("Change")).PerformClick()
                        If seq Then AllControls(d).OfType(Of Button).First(Function(b) b.Text.StartsWith("Use")).PerformClick()
                    ElseIf TypeOf d Is frm_PreDefCols Then
                        AllControls(d).OfType(Of ListBox).First().SelectedItem = "Orange"
                        Press(d, DialogResult.OK)
                        Return True
                    End If
                    Return False
                End Function)
            change(DialogResult.Cancel, False)
            Assert.Equal("Red", Comp.OSSTPIHatColName(1))
            change(DialogResult.OK, False)
            Assert.Equal("Orange", Comp.OSSTPIHatColName(1))
            ' With the predefined sequence chosen after Orange, the lines go back to Red and Blue,
            ' as read from the file.
            change(DialogResult.OK, True)
            S.ReadFile()
            Assert.Equal({"Red", "Blue"}, {Comp.OSSTPIHatColName(1), Comp.OSSTPIHatColName(2)})
        Finally
            f.Close()
        End Try
    End Sub

End Class
