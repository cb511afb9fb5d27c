' Shows one heat of a session, semi-final or final on the results form. It fills and positions the
' per-line score grid, working left to right from the left team column, optional columns added
' only when the competition or session uses them, to the mirrored team column on the right. It
' then sets colours, read-only flags, tab order and button visibility from the heat's status.
' Window redraw is switched off at the start and back on near the end, so the many moves and
' resizes show as one repaint. Later handlers read the CurrentlyDisplayedSession/Heat and
' pnl_Paint values set here.
Option Explicit On

Imports System.Data.OleDb
Imports System.Drawing.Color

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

#Region "LoadHeat etc."
    Private Sub LoadHeat(ByVal S As Integer, ByVal H As Integer)
        ' When form testing is on, entry and exit are logged as a matching pair (True here, False
        ' at the last line), with the session and heat passed along.
        If tp_FormsTestOSS Then LogActiveSubOSS(True, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, S, H)

        'Ignore Displays till we are done with LoadHeat!

        SendMessage(MyMdiClient.Handle, WM_SETREDRAW, False, 0)

        Dim V As Integer, S1 As Integer, I As Integer, HC As Integer, HC2 As Integer, w1 As Integer
        Dim TBeFMax As Integer
        Dim maxval As Integer, OpenRace As Integer

        ' The current session and heat are recorded before anything else, so code later in this
        ' method that uses CurrentlyDisplayedSession/CurrentlyDisplayedHeat reads the same S and
        ' H.
        CurrentlyDisplayedSession = S
        CurrentlyDisplayedHeat = H
        pnl_PaintS = S
        pnl_PaintH = H
        'Assign a tabindex to all controls of pnl_FormDataInfo (table of results) of the heat

        V = 0
        ' Every control in the results panel first gets a tab index of 1000 or more. For an active
        ' heat, the input boxes and close buttons are later renumbered from 1, so they come first
        ' in tab order and all other controls follow them.
        For Each ctl As Control In pnl_FormDataInfo.Controls
            V += 1
            ctl.TabIndex = 1000 + V
        Next

        ' Resets every session and heat button to "not viewed", then marks only the chosen session
        ' and heat. The outer loop covers sessions, semi-finals and finals as one run of indexes,
        ' 1 to their combined count.
        ResetOpenCloseButtonStatus(S, H)
        btn_TBsBeforeSemiFinals.BackColor = ColorButtonPanelNotViewed
        btn_TBsBeforeFinals.BackColor = ColorButtonPanelNotViewed

        For HC = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            btn_Session(HC).BackColor = ColorButtonPanelNotViewed
            For HC2 = 1 To Comp.OSSNumHeats(HC)
                btn_Heat(HC, HC2).BackColor = ColorButtonPanelNotViewed
            Next
        Next

        btn_Session(S).BackColor = ColorButtonPanelViewed
        btn_Heat(S, H).BackColor = ColorButtonPanelViewed

        ' Both tie-break panels are hidden, where they exist, so only the heat grid shows.
        If TB_Exists(1) Then pnl_TB(1).Visible = False
        If TB_Exists(2) Then pnl_TB(2).Visible = False

        MakeOSSInvisible()

        pnl_FormDataInfo.Visible = True

        lbl_HS.Visible = True

        lbl_HeatHeading1.Visible = True
        lbl_HeatHeading2.Visible = True

        'If  no TP_ID said yet, make it TP#1

        If rbtn_TeamID1(1).Checked = False And _
            rbtn_TeamID2(1).Checked = False And _
            rbtn_TeamID3(1).Checked = False And _
            rbtn_TeamID4(1).Checked = False Then rbtn_TeamID1(1).Checked = True

        ' The team-name column is at least 165 wide and grows to fit the longest unit name drawn
        ' into this heat. X3 is not declared in this method, so it keeps its value on the form and
        ' the later layout below is based on it.
        X3 = 165
        For I = 1 To Comp.OSSNumLines(S, H)
            maxval = FindControlLength2(tbox_TeamID1(I), Comp.UnitName(Comp.OSSDraw(S, H, I)))
            If X3 < maxval Then X3 = maxval
        Next
        For I = 1 To Comp.OSSNumLines(S, H)
            tbox_TeamID1(I).Visible = True
            tbox_TeamID1(I).ReadOnly = True
            tbox_TeamID1(I).TabStop = False

            tbox_TeamID2(I).Visible = True
            tbox_TeamID2(I).ReadOnly = True
            tbox_TeamID2(I).TabStop = False

            tbox_TeamHCN1(I).Visible = True
            tbox_TeamHCN1(I).ReadOnly = True
            tbox_TeamHCN1(I).TabStop = False

            tbox_TeamHCo1(I).Visible = True
            tbox_TeamHCo1(I).ReadOnly = True
            tbox_TeamHCo1(I).TabStop = False

            tbox_TeamHCN2(I).Visible = True
            tbox_TeamHCN2(I).ReadOnly = True
            tbox_TeamHCN2(I).TabStop = False

            tbox_TeamHCo2(I).Visible = True
            tbox_TeamHCo2(I).ReadOnly = True
            tbox_TeamHCo2(I).TabStop = False

            ' Each handicap pair splits the name column width in two. The halves are computed with
            ' "/" and then converted to Integer, so an odd X3 such as 165 gives 82.5, which
            ' becomes 82 under VB's round-half-to-even conversion.
            tbox_TeamID1(I).Width = X3
            tbox_TeamID2(I).Width = X3

            tbox_TeamHCN1(I).Width = X3 / 2
            tbox_TeamHCN2(I).Width = X3 / 2
            '04.10.02
            tbox_TeamHCN1(I).Location = New System.Drawing.Point(X1, tbox_TeamHCN1(I).Location.Y)
            tbox_TeamHCN2(I).Location = New System.Drawing.Point(X1, tbox_TeamHCN2(I).Location.Y)

            tbox_TeamHCo1(I).Width = X3 / 2
            tbox_TeamHCo2(I).Width = X3 / 2
            '04.10.02
            tbox_TeamHCo1(I).Location = New System.Drawing.Point(X1 + (X3 / 2), tbox_TeamHCo1(I).Location.Y)
            tbox_TeamHCo2(I).Location = New System.Drawing.Point(X1 + (X3 / 2), tbox_TeamHCo2(I).Location.Y)
        Next

        ' w1 is the running x position of the next column. It starts just right of the left name
        ' column plus a gap of X4, and each column added below moves it on by X7 + X8.
        w1 = tbox_TeamID1(1).Location.X + X3 + X4
        FindAngledRaceNameStartPoint()
        If Not Comp.TotalsOnly Then
            ' For each race there is an entry box (RRE) and, X5 + X6 to its right, a score box
            ' (RRS). Each race pair takes one column step: with 2 races, race 1 sits at w1 and
            ' race 2 at w1 + X7 + X8.
            For S1 = 1 To Comp.OsxNumRaces(S, H)
                For I = 1 To Comp.OSSNumLines(S, H)
                    tbox_RRE(S1, I).Visible = True
                    tbox_RRE(S1, I).Location = New System.Drawing.Point(w1, tbox_RRE(S1, I).Location.Y)

                    tbox_RRS(S1, I).Visible = True
                    tbox_RRS(S1, I).Location = New System.Drawing.Point(w1 + X5 + X6, tbox_RRS(S1, I).Location.Y)
                Next
                w1 = w1 + X7 + X8
            Next
        End If

        'Transport what should be TO but still tbox_RRE(1,x) because of above

        If Comp.TotalsOnly Then
            ' In totals-only mode the race loop above did not move w1. Here it advances half a
            ' step per race plus one more half step, so the single totals-entry column sits near
            ' the middle of where the race columns would have been. With 3 races, w1 moves on by
            ' about 2 × (X7 + X8).
            For S1 = 1 To Comp.OsxNumRaces(S, H)
                w1 = w1 + ((X7 + X8) / 2)
            Next
            w1 = w1 + ((X7 + X8) / 2)
            For I = 1 To Comp.OSSNumLines(S, H)
                tbox_TRRE(I).Visible = True
                tbox_TRRE(I).Location = New System.Drawing.Point(w1, tbox_TRRE(I).Location.Y)
            Next
            w1 = w1 + X7 + X8
        End If

        ' Penalty points (PP), cumulative (CF) and grand total (GT) columns are placed only when
        ' the heat or session uses them, so later columns shift left when these are absent.
        If Comp.OSSUsePP(S, H) Then
            For I = 1 To Comp.OSSNumLines(S, H)
                tbox_PP(I).Visible = True
                tbox_PP(I).Location = New System.Drawing.Point(w1, tbox_PP(I).Location.Y)
            Next
            w1 = w1 + X7 + X8
        End If

        For I = 1 To Comp.OSSNumLines(S, H)
            tbox_Totals(I).Visible = True
            tbox_Totals(I).Location = New System.Drawing.Point(w1, tbox_Totals(I).Location.Y)
        Next
        w1 = w1 + X7 + X8

        If Comp.hasCF(S) Then
            For I = 1 To Comp.OSSNumLines(S, H)
                tbox_CF(I).Visible = True
                tbox_CF(I).Location = New System.Drawing.Point(w1, tbox_CF(I).Location.Y)
            Next
            w1 = w1 + X7 + X8
        End If

        If Comp.hasGT(S) Then
            For I = 1 To Comp.OSSNumLines(S, H)
                tbox_GT(I).Visible = True
                tbox_GT(I).Location = New System.Drawing.Point(w1, tbox_GT(I).Location.Y)
            Next
            w1 = w1 + X7 + X8
        End If

        'Make TBeF control visible if last Total Session
        TBeFMax = 0
        ' Tie-break controls only appear in the last overall session, and only when tie-breaking
        ' is flagged for this heat number. TBeFMax records the highest group number found among
        ' the lines.
        If Comp.isLastOverallSession(S) Then
            If Comp.TBeF(H) Then
                For I = 1 To Comp.OSSNumLines(S, H)
                    ' A line takes part only when its group text converts to a number above 0. Its
                    ' combo box gets the stored tie-break position and its label gets the group
                    ' number. Other lines keep their texts but stay hidden.
                    If GPC_StrToInt(Comp.TBeFGroup(H, I)) > 0 Then
                        cbox_TBeF(I).Visible = True
                        cbox_TBeF(I).Text = Comp.TBeFPos(H, I)
                        lbl_TBeF(I).Visible = True
                        lbl_TBeF(I).Enabled = True
                        lbl_TBeF(I).Text = Comp.TBeFGroup(H, I)
                        If TBeFMax < CInt(lbl_TBeF(I).Text) Then TBeFMax = CInt(lbl_TBeF(I).Text)
                    Else
                        cbox_TBeF(I).Visible = False
                        cbox_TBeF(I).Text = (Comp.TBeFPos(H, I))
                        lbl_TBeF(I).Visible = False
                        lbl_TBeF(I).Text = Comp.TBeFGroup(H, I)
                    End If
                Next

                ' The editable DropDown style is set before the items are rebuilt, so the stored
                ' position can be written into Text whatever the item list holds at that moment.
                For HC = 1 To Comp.OSSNumLines(S, H)
                    cbox_TBeF(HC).DropDownStyle = ComboBoxStyle.DropDown
                Next
                For HC = 1 To Comp.OSSNumLines(S, H)
                    If GPC_StrToInt(Comp.TBeFGroup(H, HC)) > 0 Then
                        'Look for number of TeamIDs in Group number HC
                        V = 0
                        cbox_TBeF(HC).Items.Clear()
                        cbox_TBeF(HC).Items.Add("")
                        For S1 = 1 To Comp.OSSNumLines(S, H)
                            If Comp.TBeFGroup(H, HC) = Comp.TBeFGroup(H, S1) Then
                                V += 1
                                cbox_TBeF(HC).Items.Add(V.ToString)
                            End If
                        Next
                        cbox_TBeF(HC).Text = Comp.TBeFPos(H, HC)
                    End If
                Next

                If tpTB0 Then
                    For I = 1 To Comp.OSSNumLines(S, H)
                        If GPC_StrToInt(Comp.TBeFGroup(H, I)) > 0 Then
                            cbox_TBeF(I).Text = Comp.TBeFPos(H, I)
                        End If
                    Next
                End If

                'Loop all lbl_TBeF() controls and give them a default color.
                For I = 1 To Comp.OSSNumLines(S, H)
                    lbl_TBeF(I).ForeColor = Color.Black
                Next
                If tpAutoTest Then lbl_TBeF(0).Location = New System.Drawing.Point(w1, tbox_Totals(1).Location.Y - 50)

                ' The tie-break label sits 70% of X7 to the right of its combo box, and the pair
                ' together take one column step.
                For I = 1 To Comp.OSSNumLines(S, H)
                    cbox_TBeF(I).Location = New System.Drawing.Point(w1, cbox_TBeF(I).Location.Y)
                    lbl_TBeF(I).Location = New System.Drawing.Point((w1 + (X7 * 0.7)), lbl_TBeF(I).Location.Y)
                Next
                w1 = w1 + X7 + X8
                If tpAutoTest Then lbl_TBeF(0).Visible = True
            End If
        End If

        For I = 1 To Comp.OSSNumLines(S, H)
            tbox_Pos(I).Visible = True
            tbox_Pos(I).Location = New System.Drawing.Point(w1, tbox_Pos(I).Location.Y)
        Next
        w1 = w1 + X7 + X8

        ' The right name column mirrors the left one, but with the order swapped: the HCo box is
        ' at the column start and HCN is half a width to its right. On the left side, HCN comes
        ' first.
        For I = 1 To Comp.OSSNumLines(S, H)
            tbox_TeamID2(I).Location = New System.Drawing.Point(w1, tbox_TeamID2(I).Location.Y)
            tbox_TeamHCo2(I).Location = New System.Drawing.Point(w1, tbox_TeamHCo2(I).Location.Y)
            tbox_TeamHCN2(I).Location = New System.Drawing.Point(w1 + (tbox_TeamID2(I).Width / 2), tbox_TeamHCN2(I).Location.Y)
        Next

        ' The heading text depends on the session kind. A regular session prefixes the session
        ' description, while semi-finals and finals show the heat description alone. The second
        ' heading copies the first.
        If Comp.isSession(S) Then
            lbl_HeatHeading1.Text = Comp.SessionDesc(S, False, False) & ", " & Comp.HeatDesc(S, H, Comp.OSSNumHeats(S), True, False, True, False)
        ElseIf Comp.isSemiFinal(S) Then
            lbl_HeatHeading1.Text = Comp.HeatDesc(S, H, Comp.OSSNumHeats(S), True, False, True, False)
        ElseIf Comp.isFinal(S) Then
            lbl_HeatHeading1.Text = Comp.HeatDesc(S, H, Comp.OSSNumHeats(S), True, False, True, False)
        End If
        lbl_HeatHeading2.Text = lbl_HeatHeading1.Text

        ' The second heading is right-aligned to the right name column: its x position is that
        ' column's right edge minus the label's measured width.
        V = tbox_TeamID2(1).Location.X + tbox_TeamID2(1).Width - FindLabelWidth(lbl_HeatHeading1)
        lbl_HeatHeading2.Location = New System.Drawing.Point(V, lbl_HeatHeading1.Location.Y)

        ' The bottom buttons line up one Y5 below the last line of this heat. Each view-results
        ' button matches the width of the name column above it, and each race close button sits
        ' under its race entry column.
        xbtn_ViewResults(1).Location = New System.Drawing.Point(tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.X, tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5)
        xbtn_ViewResults(2).Location = New System.Drawing.Point(tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.X, tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.Y + Y5)
        xbtn_ViewResults(1).Width = tbox_TeamID1(Comp.OSSNumLines(S, H)).Width
        xbtn_ViewResults(2).Width = tbox_TeamID2(Comp.OSSNumLines(S, H)).Width

        For I = 1 To Comp.OsxNumRaces(S, H)
            btn_CloseRace(I).Location = New System.Drawing.Point(tbox_RRE(I, 1).Location.X, tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5)
        Next
        btn_CloseTotals.Location = New System.Drawing.Point(tbox_TRRE(1).Location.X, tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5)

        ' Test buttons go a second Y5 lower. On the left they run rightwards from the name column
        ' with 10-pixel gaps. On the right they run leftwards from the right edge of the right
        ' name column, so both sets stay inside the grid.
        xbtn_TestFill1Race(1).Location = New System.Drawing.Point(tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.X, _
        tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        xbtn_TestFillAllRaces(1).Location = New System.Drawing.Point(tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.X + 10 + xbtn_TestFill1Race(1).Width, _
        tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        xbtn_TestCloseHeat(1).Location = New System.Drawing.Point(tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.X + 10 + xbtn_TestFill1Race(1).Width + 10 + xbtn_TestFillAllRaces(1).Width, _
        tbox_TeamID1(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        xbtn_TestFill1Race(2).Location = New System.Drawing.Point(tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.X + tbox_TeamID2(Comp.OSSNumLines(S, H)).Width - xbtn_TestFill1Race(2).Width, _
        tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        xbtn_TestFillAllRaces(2).Location = New System.Drawing.Point(xbtn_TestFill1Race(2).Location.X - 10 - xbtn_TestFillAllRaces(2).Width, _
        tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        xbtn_TestCloseHeat(2).Location = New System.Drawing.Point(xbtn_TestFillAllRaces(2).Location.X - 10 - xbtn_TestCloseHeat(2).Width, _
        tbox_TeamID2(Comp.OSSNumLines(S, H)).Location.Y + Y5 + Y5)

        'Assign tbox_TeamID#(1-MaxX) with the numbers of the current heat
        SetTPIID(S, H, 1)

        'Assign RRE, RRS, T- and PP scores if booked for
        'this heat by the referee
        If Not Comp.TotalsOnly Then
            ' The stored values for this heat are copied in, either per race and line or, in
            ' totals-only mode, one totals entry per line. Optional columns are filled only when
            ' they are shown.
            For S1 = 1 To Comp.OsxNumRaces(S, H)
                For I = 1 To Comp.OSSNumLines(S, H)
                    tbox_RRE(S1, I).Text = Comp.OSSRRE(S, H, S1, I)
                    tbox_RRS(S1, I).Text = Comp.OSSRRS(S, H, S1, I)
                Next
            Next
        Else
            For I = 1 To Comp.OSSNumLines(S, H)
                tbox_TRRE(I).Text = Comp.OSSTRRE(S, H, I)
            Next
        End If

        For I = 1 To Comp.OSSNumLines(S, H)
            If Comp.OSSUsePP(S, H) Then tbox_PP(I).Text = Comp.OSSPP(S, H, I)
            tbox_Totals(I).Text = Comp.OSSTotal(S, H, I)
            If Comp.hasCF(S) Then tbox_CF(I).Text = Comp.OSSCF(S, H, I)
            If Comp.hasGT(S) Then tbox_GT(I).Text = Comp.OSSGT(S, H, I)
            tbox_Pos(I).Text = Comp.OSSPos(S, H, I)
        Next

        'Change color to closed or open heat and make all boxes
        'Read Only or not
            ' Only these three states are handled. For any other value the boxes keep colours and
            ' lock state from the previously shown heat.
            Select Case Comp.OSSHS(S, H)
                ' Closed and closed-and-sorted heats are both shown read-only. The handicap boxes
                ' are hidden, the entry boxes are locked and out of tab order, and all race and
                ' totals close buttons are hidden.
                Case HeatStatus.Closed, HeatStatus.ClosedSorted
                    chbox_UsePP.Visible = True
                    chbox_UsePP.Enabled = False
                    chbox_UsePP.Checked = Comp.OSSUsePP(S, H)
                    pnl_FormDataInfo.BackColor = ColorPanelClosed
                    lbl_HS.ForeColor = Red
                    lbl_HS.Text = txtF05T313 'Heat is closed
                    If Comp.OSSHS(S, H) = HeatStatus.ClosedSorted Then lbl_HS.Text = txtF05T314 'Heat is closed and sorted
                    ' The status label is centred between X1 and the right edge of the right name
                    ' column. With X1 = 10 and a right edge of 810, x = 800 / 2 − width / 2 + 10,
                    ' which puts its centre at 410.
                    lbl_HS.Location = New System.Drawing.Point((tbox_TeamID2(1).Location.X + tbox_TeamID2(1).Width - X1) / 2 - (FindLabelWidth(lbl_HS) / 2) + X1, lbl_HeatHeading1.Location.Y)
                    For I = 1 To Comp.OSSNumLines(S, H)
                        tbox_TeamHCN1(I).Visible = False
                        tbox_TeamHCo1(I).Visible = False
                        tbox_TeamHCN2(I).Visible = False
                        tbox_TeamHCo2(I).Visible = False
                    Next
                    If Comp.TotalsOnly Then
                        For I = 1 To Comp.OSSNumLines(S, H)
                            tbox_TRRE(I).BackColor = ColorInputBoxClosed
                            tbox_TRRE(I).ReadOnly = True
                            tbox_TRRE(I).TabStop = False
                        Next
                    Else
                        For S1 = 1 To Comp.OsxNumRaces(S, H)
                            For I = 1 To Comp.OSSNumLines(S, H)
                                tbox_RRE(S1, I).BackColor = ColorInputBoxClosed
                                tbox_RRE(S1, I).ReadOnly = True
                                tbox_RRE(S1, I).TabStop = False
                                tbox_RRS(S1, I).BackColor = ColorSumBoxClosed
                            Next
                        Next
                    End If
                    For S1 = 1 To PreparedOSSRaces
                        btn_CloseRace(S1).Visible = False
                        btn_CloseTotals.Visible = False
                    Next
                    For I = 1 To Comp.OSSNumLines(S, H)
                        If Comp.OSSUsePP(S, H) Then
                            tbox_PP(I).ReadOnly = True
                            tbox_PP(I).TabStop = False
                            tbox_PP(I).BackColor = ColorInputBoxClosed
                        End If
                        ' In the second of a double final, the totals boxes keep their colour
                        ' instead of taking the closed colour.
                        If Not Comp.isSecondDblFinal(S) Then tbox_Totals(I).BackColor = ColorSumBoxClosed
                        If Comp.hasCF(S) Then tbox_CF(I).BackColor = ColorSumBoxClosed
                        If Comp.hasGT(S) Then tbox_GT(I).BackColor = ColorSumBoxClosed
                        tbox_Pos(I).BackColor = ColorSumBoxClosed
                    Next
                    ' In a closed heat the tie-break combos still show their values but cannot be
                    ' changed. When the highest group is 1, the labels take the same colour as the
                    ' panel background set above, so they blend into it.
                    If Comp.isLastOverallSession(S) Then
                        If Comp.TBeF(H) Then
                            For I = 1 To Comp.OSSNumLines(S, H)
                                cbox_TBeF(I).DropDownStyle = ComboBoxStyle.DropDown
                                cbox_TBeF(I).Enabled = False
                            Next
                            If TBeFMax = 1 Then
                                For I = 1 To Comp.OSSNumLines(S, H)
                                    lbl_TBeF(I).ForeColor = ColorPanelClosed
                                Next
                            End If
                        End If
                    End If
                    xbtn_ViewResults(1).Visible = True
                    xbtn_ViewResults(1).Enabled = True
                    xbtn_ViewResults(2).Visible = True
                    xbtn_ViewResults(2).Enabled = True
                    btn_SortHeat.Visible = True
                    ' Sorting is offered only for a heat that is closed but not yet sorted. Once
                    ' it is ClosedSorted, the button stays visible but is disabled.
                    If Comp.OSSHS(S, H) = HeatStatus.Closed Then
                        btn_SortHeat.Enabled = True
                    End If
                    If Comp.OSSHS(S, H) = HeatStatus.ClosedSorted Then
                        btn_SortHeat.Enabled = False
                    End If
                ' For an open heat, the handicap boxes stay visible and the PP entries become
                ' editable. If a team-ID display type above 1 was chosen, the IDs are filled again
                ' with that type, replacing the type-1 fill done earlier.
                Case HeatStatus.Active
                    chbox_UsePP.Visible = True
                    chbox_UsePP.Enabled = True
                    chbox_UsePP.Checked = Comp.OSSUsePP(S, H)
                    pnl_FormDataInfo.BackColor = ColorPanelOpen
                    lbl_HS.ForeColor = Green
                    lbl_HS.Text = txtF05T312 'Heat is open
                    lbl_HS.Location = New System.Drawing.Point((tbox_TeamID2(1).Location.X + tbox_TeamID2(1).Width - X1) / 2 - (FindLabelWidth(lbl_HS) / 2) + X1, lbl_HeatHeading1.Location.Y)
                    pnl_TeamID(1).Visible = True
                    If Comp.OSSTPIIDType > 1 Then
                        'Sets OSSTPIIDType to NEW type if not first one
                        SetTPIID(S, H, Comp.OSSTPIIDType)
                    End If
                    If Not Comp.TotalsOnly Then
                        For S1 = 1 To Comp.OsxNumRaces(S, H)
                            For I = 1 To Comp.OSSNumLines(S, H)
                                tbox_RRS(S1, I).BackColor = ColorSumBoxOpen
                            Next
                        Next
                    Else
                        For I = 1 To Comp.OSSNumLines(S, H)
                            tbox_TRRE(I).BackColor = ColorInputBoxOpen
                        Next
                    End If
                    For S1 = 1 To Comp.OsxNumRaces(S, H)
                    Next
                    ' The position boxes are filled a second time here, from the same source as
                    ' the fill above, before being coloured as open.
                    For I = 1 To Comp.OSSNumLines(S, H)
                        If Comp.OSSUsePP(S, H) Then
                            tbox_PP(I).ReadOnly = False
                            tbox_PP(I).TabStop = True
                            tbox_PP(I).BackColor = ColorInputBoxOpen
                        End If
                        If Not Comp.isSecondDblFinal(S) Then tbox_Totals(I).BackColor = ColorSumBoxOpen
                        If Comp.hasCF(S) Then tbox_CF(I).BackColor = ColorSumBoxOpen
                        If Comp.hasGT(S) Then tbox_GT(I).BackColor = ColorSumBoxOpen
                        tbox_Pos(I).Text = Comp.OSSPos(S, H, I)
                        tbox_Pos(I).BackColor = ColorSumBoxOpen
                    Next
                    ' In an open heat the combos switch to DropDownList, so a tie-break position
                    ' can only be picked from the list built above. With a single group, the
                    ' labels again take the panel background colour.
                    If Comp.isLastOverallSession(S) Then
                        If Comp.TBeF(H) Then
                            For I = 1 To Comp.OSSNumLines(S, H)
                                cbox_TBeF(I).DropDownStyle = ComboBoxStyle.DropDownList
                                cbox_TBeF(I).Enabled = True
                            Next
                            If TBeFMax = 1 Then
                                For I = 1 To Comp.OSSNumLines(S, H)
                                    lbl_TBeF(I).ForeColor = ColorPanelOpen
                                Next
                            End If
                        End If
                    End If
                    If Comp.OSSTestMode Then
                        xbtn_TestFill1Race(1).Visible = True
                        xbtn_TestFill1Race(2).Visible = True
                        xbtn_TestFillAllRaces(1).Visible = True
                        xbtn_TestFillAllRaces(2).Visible = True
                        xbtn_TestCloseHeat(1).Visible = True
                        xbtn_TestCloseHeat(2).Visible = True
                    End If
                    xbtn_ViewResults(1).Visible = True
                    xbtn_ViewResults(2).Visible = True
                    btn_SortHeat.Visible = True
                    btn_SortHeat.Enabled = False
                    ' The open race decides each column's state. Earlier races are shown closed,
                    ' that race is opened, and later ones are marked not opened yet. When no race
                    ' is open (0), none of these three calls runs and the columns keep their
                    ' settings from above.
                    If Not Comp.TotalsOnly Then
                        OpenRace = OpenRaceNum2(S, H)
                        If OpenRace > 0 Then
                            For S1 = 1 To OpenRace - 1
                                SetRaceColumnClose(S, H, S1, False)
                            Next
                            SetRaceColumnOpen(S, H, OpenRace)
                            For S1 = OpenRace + 1 To Comp.OsxNumRaces(S, H)
                                SetRaceColumnNotOpenedYet(S, H, S1, False)
                            Next
                        End If
                    Else
                        ' In totals-only mode, an open-race result of 0 locks the totals entries
                        ' and hides their close button. Any other result makes the entries
                        ' editable and shows the close button.
                        OpenRace = OpenRaceNum2(S, H)
                        If OpenRace = 0 Then
                            For I = 1 To Comp.OSSNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                                tbox_TRRE(I).ReadOnly = True
                                tbox_TRRE(I).TabStop = False
                                tbox_TRRE(I).BackColor = ColorInputBoxClosed
                            Next
                            btn_CloseTotals.Visible = False
                        Else
                            For I = 1 To Comp.OSSNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                                tbox_TRRE(I).ReadOnly = False
                                tbox_TRRE(I).TabStop = True
                                tbox_TRRE(I).BackColor = ColorInputBoxOpen
                            Next
                            btn_CloseTotals.Visible = True
                            btn_CloseTotals.Enabled = True
                        End If
                    End If
                    ' The bottom buttons are placed by the routine that matches the column layout
                    ' chosen above.
                    If Comp.TotalsOnly Then
                        AdjustHeatBottomButtonsTO(S, H)
                    Else
                        AdjustHeatBottomButtons(S, H)
                    End If
                    ' The tab order of the input fields runs down each race column and then to
                    ' that race's close button, then across, and ends with the PP boxes. With 2
                    ' races and 4 lines: RRE(1,1–4) = 1–4, CloseRace(1) = 5, RRE(2,1–4) = 6–9,
                    ' CloseRace(2) = 10, PP(1–4) = 11–14. The PP boxes are numbered whether or not
                    ' the column is shown.
                    V = 0
                    If Not Comp.TotalsOnly Then
                        For S1 = 1 To Comp.OsxNumRaces(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                            For I = 1 To Comp.OSSNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                                V += 1
                                tbox_RRE(S1, I).TabIndex = V
                            Next
                            V += 1
                            btn_CloseRace(S1).TabIndex = V
                        Next
                    Else
                        For I = 1 To Comp.OSSNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                            V += 1
                            tbox_TRRE(I).TabIndex = V
                        Next
                        V += 1
                        btn_CloseTotals.TabIndex = V
                    End If
                    For I = 1 To Comp.OSSNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                        V += 1
                        tbox_PP(I).TabIndex = V
                    Next
                ' A heat that is not opened yet is shown entirely locked, in the start colours.
                ' The penalty-points checkbox is hidden and cleared, and, unlike the closed case,
                ' the totals boxes are also set read-only and removed from tab order.
                Case HeatStatus.NotOpenedYet
                    chbox_UsePP.Visible = False
                    chbox_UsePP.Enabled = False
                    chbox_UsePP.Checked = False
                    pnl_FormDataInfo.BackColor = ColorPanelStart
                    lbl_HS.ForeColor = DarkGray
                    lbl_HS.Text = txtF05T311 'Heat not opened yet
                    lbl_HS.Location = New System.Drawing.Point((tbox_TeamID2(1).Location.X + tbox_TeamID2(1).Width - X1) / 2 - (FindLabelWidth(lbl_HS) / 2) + X1, lbl_HeatHeading1.Location.Y)
                    For I = 1 To Comp.OSSNumLines(S, H)
                        tbox_TeamHCN1(I).Visible = False
                        tbox_TeamHCo1(I).Visible = False
                        tbox_TeamHCN2(I).Visible = False
                        tbox_TeamHCo2(I).Visible = False
                    Next
                    If Comp.TotalsOnly Then
                        For I = 1 To Comp.OSSNumLines(S, H)
                            tbox_TRRE(I).BackColor = ColorInputBoxClosed
                            tbox_TRRE(I).ReadOnly = True
                            tbox_TRRE(I).TabStop = False
                        Next
                    Else
                        For S1 = 1 To Comp.OsxNumRaces(S, H)
                            For I = 1 To Comp.OSSNumLines(S, H)
                                tbox_RRE(S1, I).BackColor = ColorInputBoxStart
                                tbox_RRE(S1, I).ReadOnly = True
                                tbox_RRE(S1, I).TabStop = False
                                tbox_RRS(S1, I).BackColor = ColorSumBoxStart
                            Next
                        Next
                    End If
                    ' The loop over PreparedOSSRaces hides every prepared race close button, not
                    ' only those for this heat's races. The totals close button is hidden on each
                    ' pass.
                    For S1 = 1 To PreparedOSSRaces
                        btn_CloseRace(S1).Visible = False
                        btn_CloseTotals.Visible = False
                    Next
                    For I = 1 To Comp.OSSNumLines(S, H)
                        If Comp.OSSUsePP(S, H) Then
                            tbox_PP(I).ReadOnly = True
                            tbox_PP(I).TabStop = False
                            tbox_PP(I).BackColor = ColorInputBoxStart
                        End If
                        tbox_Totals(I).BackColor = ColorSumBoxStart
                        tbox_Totals(I).ReadOnly = True
                        tbox_Totals(I).TabStop = False
                        If Comp.hasCF(S) Then tbox_CF(I).BackColor = ColorSumBoxStart
                        If Comp.hasGT(S) Then tbox_GT(I).BackColor = ColorSumBoxStart
                        tbox_Pos(I).BackColor = ColorSumBoxStart
                    Next
                    btn_SortHeat.Visible = True
                    btn_SortHeat.Enabled = False
            End Select

        V = 10
        S1 = 1
        I = 1
        ' Sums are hidden only when the automatic-test flag and the hide-sums setting are both on.
        If tpAutoTest Then
            If HideSums Then
                DoHideSums()
            End If
        End If

        ' Redraw is switched back on (VB True is −1), ending the suspension from the start of the
        ' method. The refresh then repaints the client area once with the final layout.
        SendMessage(MyMdiClient.Handle, WM_SETREDRAW, -1, 0)
        MyMdiClient.Refresh()

        ' Focus goes to the status label for heats that cannot be edited, so no input box is
        ' focused. For an open heat, PosFirstFree chooses the focus position instead.
        Select Case Comp.OSSHS(S, H)
            Case HeatStatus.Closed, HeatStatus.ClosedSorted
                lbl_HS.Focus()
            Case HeatStatus.Active
                PosFirstFree()
            Case HeatStatus.NotOpenedYet
                lbl_HS.Focus()
        End Select

        ' Recording "Heat" as the displayed unit lets other code tell this view apart from other
        ' kinds of display on the same form.
        DisplayedUnit = "Heat"

        ' The final control positions are dumped only after all layout above is complete.
        DumpOssControlsCoordinates()

        If tp_FormsTestOSS Then LogActiveSubOSS(False, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, S, H)

    End Sub

#End Region

End Class
