Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    Private xbtn_TestFill1Race() As Windows.Forms.Button                    ' Button for one race test input
    Private xbtn_TestFillAllRaces() As Windows.Forms.Button                 ' Button for all races test input
    Private xbtn_TestCloseHeat() As Windows.Forms.Button                    ' Button Close heat Test 
    Private btn_CloseTotals As System.Windows.Forms.Button

    ''' <summary>
    ''' Checks one race column, asks for referee approval, converts positions to points in position
    ''' mode, then closes the race and writes the comp file. Any failed check or Cancel exits with
    ''' the race still open and nothing saved.
    ''' </summary>
    Private Sub Handler_btn_CloseRace_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim ReadyForWarnings As Boolean = True

        Dim iSession As Integer
        Dim iHeat As Integer
        Dim iR As Integer
        ' -------------------------------------

        Dim txtTmp As String
        Dim a As Integer
        Dim RaceNum As Integer
        Dim AllLinesFilled As Boolean
        Dim TmpArray() As Double
        Dim WhatsWrong As Boolean
        Dim w1, w2, w3, w4, w5, w6 As String
        Dim MyReply As Windows.Forms.DialogResult
        Dim AllLinesEmpty As Boolean
        Dim PosNum As Integer
        Dim fIRE As Boolean
        Dim PrevPos As Integer
        Dim fIEP As Boolean
        Dim fEP As Boolean
        Dim NumOfLines As Integer
        Dim PositionNum() As Integer

        Dim dataSender As String

        ' The button name must start with the race number followed by a dot. For example, a name
        ' starting with "3." selects race column 3. CInt throws if that first part is not numeric.
        dataSender = CType(Sender, Windows.Forms.Button).Name

        Dim tmpWord() As String
        tmpWord = dataSender.Split("."c)

        RaceNum = CInt(tmpWord(0))
        iSession = CurrentlyDisplayedSession
        iHeat = CurrentlyDisplayedHeat

        'Detirmine NumOfLines
        NumOfLines = 0
        ' In heats and semi-finals, NumOfLines is the largest line count of any heat in the
        ' session, so every heat expects the same top value. In a final only this heat counts.
        ' Example: heats of 4 and 3 lines give NumOfLines 4.
        If M3b.Comp.isSession(iSession) Or M3b.Comp.isSemiFinal(iSession) Then
            For a = 1 To M3b.Comp.OssNumHeats(iSession)
                If NumOfLines < M3b.Comp.OssNumLines(iSession, a) Then
                    NumOfLines = M3b.Comp.OssNumLines(iSession, a)
                End If
            Next
        ElseIf M3b.Comp.isFinal(iSession) Then
            NumOfLines = M3b.Comp.OssNumLines(iSession, iHeat)
        Else
            MsgBox("Internal Error in  WhatSessionIsIt5")
        End If

        'Here we check that all points are filled in. If Not we warn the user.
        Select Case M3b.Comp.PosMode
            Case False
                AllLinesFilled = True
                For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                    ' This emptiness check reads the text boxes. The legality check below reads
                    ' the stored OssRRE values.
                    If tbox_RRE(RaceNum, iR).Text = "" Then
                        AllLinesFilled = False
                    End If
                Next
                If Not AllLinesFilled Then
                    MessageBox.Show("Please fill in all points for this race before closing the race.", _
                        "Points are missing.", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
                    ' Focus goes to the first empty box. The routine exits whether or not one is
                    ' found.
                    For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                        If tbox_RRE(RaceNum, iR).Text = "" Then
                            tbox_RRE(RaceNum, iR).Focus()
                            Exit Sub
                        End If
                    Next
                    Exit Sub
                Else
                    ' Test mode skips the legality warning entirely.
                    If Not M3b.Comp.OSSTestMode Then
                        'Check if the points are legal

                        ReDim TmpArray(M3b.Comp.OssNumLines(iSession, iHeat))
                        WhatsWrong = False
                        ' Slot 0 gets 9999 so that after the descending sort it stays at index 0,
                        ' leaving indices 1 to n for the entered points, highest first. It must
                        ' exceed any legal point value.
                        TmpArray(0) = 9999
                        For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                            TmpArray(iR) = M3b.Comp.OssRRE(iSession, iHeat, RaceNum, iR)
                        Next
                        Array.Sort(TmpArray)
                        Array.Reverse(TmpArray)
                        For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                            ' Points must be exactly NumOfLines, NumOfLines-1, and so on, in any
                            ' order. Example: NumOfLines 4 in a 3-line heat expects 4, 3, 2, so a
                            ' heat smaller than the largest one never expects 1.
                            If TmpArray(iR) <> (NumOfLines - (iR - 1)) Then
                                WhatsWrong = True
                            End If
                        Next
                        If WhatsWrong Then
                            w1 = "Invalid points?"
                            w2 = "Are all points properly filled in?" & vbNewLine & vbNewLine
                            w3 = "Some or all of the points for this race does not correspond to the normal rules for how points should be given." & vbNewLine & vbNewLine
                            w4 = "Points for this race should normally be: "
                            For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                                w4 &= NumOfLines - (iR - 1)
                                If iR < M3b.Comp.OssNumLines(iSession, iHeat) Then
                                    w4 &= ", "
                                End If
                            Next iR
                            w4 &= " in a random sequence, but they are not." & vbNewLine & vbNewLine
                            w5 = "Press OK to accept the points or CANCEL to revert and correct them."
                            ' A mismatch only warns. OK keeps the points and Cancel, the default
                            ' button, aborts the close.
                            MyReply = MessageBox.Show(w2 & w3 & w4 & w5, _
                                w1, _
                                MessageBoxButtons.OKCancel, _
                                MessageBoxIcon.Exclamation, _
                                MessageBoxDefaultButton.Button2)
                            If MyReply = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            ' ReadyForWarnings is always True, so this branch is the PosMode = True case.
            Case ReadyForWarnings
                'Position Mode is on. All positions must be valid before the race can be closed.
                'Here we check that all the positions in a race are consistent with the syntax that we require.
                '   1 All positions must start with position '1'
                '   2 After '1’ all subsequent positions must increase by a value of '1'.
                '   3 An empty position is treated as a disqualification


                '1 ----------Test for all positions empty.

                Dim EMPTY_AREA As Integer = 9999
                ' Index 0 holds 0 and empty lines hold EMPTY_AREA. After the ascending sort,
                ' indices 1 to n hold the entered positions lowest first, with empties at the end.
                ' CInt throws on a non-numeric position.
                ReDim PositionNum(M3b.Comp.OssNumLines(iSession, iHeat))
                PositionNum(0) = 0
                For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                    If M3b.Comp.OssRRE(iSession, iHeat, RaceNum, iR) = "" Then
                        PositionNum(iR) = EMPTY_AREA
                    Else
                        PositionNum(iR) = CInt(M3b.Comp.OssRRE(iSession, iHeat, RaceNum, iR))
                    End If
                Next iR
                Array.Sort(PositionNum)
                AllLinesEmpty = True
                For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                    If PositionNum(iR) <> EMPTY_AREA Then
                        AllLinesEmpty = False
                    End If
                Next

                ' The race is refused when every line is empty. Zero points for all lines can only
                ' be entered with position mode off.
                If AllLinesEmpty Then
                    w1 = "All Positions Empty"
                    w2 = "All positions are empty." & vbNewLine & vbNewLine
                    w3 = "This is not legal and must be corrected before closing the race." & vbNewLine & vbNewLine
                    w4 = "If your intention is to enter 0 – zero points for all lines then you must disable the 'Position Mode' and then enter ‘0’ points for all the lines in that race before closing the race." & vbNewLine & vbNewLine
                    w5 = "After the race has been closed you may re-enable the 'Position Mode' again for the next race." & vbNewLine & vbNewLine
                    w6 = "Please refer to the documentation, (Main menu, Help – View Documentation), chapter. 'Position Mode' for further information."

                    MessageBox.Show(w2 & w3 & w4 & w5 & w6, _
                                        w1, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Error, _
                                        MessageBoxDefaultButton.Button1)
                    tbox_RRE(RaceNum, 1).Focus()
                    Exit Sub
                Else

                    WhatsWrong = False
                    fIEP = False
                    fEP = False
                    ' Sorted positions must start at 1. Example traces: 1, 2, 3 passes; 1, 1, 3
                    ' passes this loop; 1, 1, 2 and 1, 3 fail; 2, 3, 4 fails here.
                    If PositionNum(1) = 1 Then
                        For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                            ' A value equal to its index is in sequence and ends any tie.
                            If PositionNum(iR) = iR Then
                                fIRE = False
                                PosNum = 0
                            ElseIf Not fIRE And PositionNum(iR) = iR - 1 Then
                                fIRE = True
                                PosNum = iR - 1
                            ElseIf PositionNum(iR) = PosNum Then
                                PrevPos = 0
                            ElseIf PositionNum(iR) = EMPTY_AREA Then
                                PrevPos = 0
                            Else
                                WhatsWrong = True
                                Exit For
                            End If
                        Next
                    Else
                        WhatsWrong = True
                    End If

                    If WhatsWrong Then
                        w1 = "Invalid Positions"
                        w2 = "You have entered positions that are not consistent." & vbNewLine & vbNewLine
                        w3 = "This is not legal and must be corrected before closing the race." & vbNewLine & vbNewLine
                        w4 = "Positions must start from 1 and increase by 1. Disqualifications must be entered as blank/empty values." & vbNewLine & vbNewLine
                        w5 = "Please refer to the documentation, (Main menu, Help – View Documentation), chapter. 'Position Mode' for further information."

                        MessageBox.Show(w2 & w3 & w4 & w5, _
                                            w1, _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Error, _
                                            MessageBoxDefaultButton.Button1)
                        tbox_RRE(RaceNum, 1).Focus()
                        Exit Sub
                    Else

                        ' Ties that passed the sequence check are rejected here. The loop starts
                        ' at 2 because index 1 is always 1. Example: 1, 1, 3 has a 1 at index 2.
                        For iR = 2 To M3b.Comp.OssNumLines(iSession, iHeat)
                            If PositionNum(iR) = iR - 1 Then
                                fIEP = True
                                Exit For
                            End If
                        Next iR

                        If fIEP Then
                            w1 = "Equal Positions"
                            w2 = "You have entered two or more equal positions." & vbNewLine & vbNewLine
                            w3 = "This is not legal and must be corrected before closing the race." & vbNewLine & vbNewLine
                            w4 = "If your intention is to enter split points because two or more riders passed the finishing line simultaneously then you must disable the 'Position Mode' and then enter the actual points for all the lines in that race before closing the race." & vbNewLine & vbNewLine
                            w5 = "After the race has been closed you may re-enable the 'Position Mode' again for the next race."

                            MessageBox.Show(w2 & w3 & w4 & w5, _
                                                w1, _
                                                MessageBoxButtons.OK, _
                                                MessageBoxIcon.Error, _
                                                MessageBoxDefaultButton.Button1)
                            tbox_RRE(RaceNum, 1).Focus()
                            Exit Sub
                        End If

                        ' Empty lines sort to the end. Any one found means a disqualification that
                        ' OK turns into 0 points. Cancel is the default.
                        For iR = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                            If PositionNum(iR) = EMPTY_AREA Then
                                fEP = True
                                Exit For
                            End If
                        Next iR

                        If fEP Then
                            w1 = "Empty Positions"
                            w2 = "You have entered one or more empty positions." & vbNewLine & vbNewLine
                            w3 = "If you proceed, these empty positions will be interpreted as disqualifications and converted to 0 – zero points." & vbNewLine & vbNewLine
                            w4 = "Press OK to accept the empty positions as disqualifications, or CANCEL to revert and correct them."
                            MyReply = MessageBox.Show(w2 & w3 & w4, _
                                w1, _
                                MessageBoxButtons.OKCancel, _
                                MessageBoxIcon.Exclamation, _
                                MessageBoxDefaultButton.Button2)
                            If MyReply = Windows.Forms.DialogResult.Cancel Then
                                tbox_RRE(RaceNum, 1).Focus()
                                Exit Sub
                            End If
                        End If

                    End If
                End If
        End Select

        'And now for the classic warning

        txtTmp = "points"
        If M3b.Comp.PosMode Then
            txtTmp = "positions"
        End If

        ' Test mode skips the referee confirmation. Otherwise Cancel, the default button, leaves
        ' the race open.
        If Not M3b.Comp.OSSTestMode Then
            w1 = "Closing the race"
            w2 = "Are all " & txtTmp & " approved by the referee?" & vbNewLine & vbNewLine
            w3 = "You should not close any race unless the referee have approved it." & vbNewLine & vbNewLine
            w4 = "If you need to make changes to this race after it has been closed, you need to do so using the button ’Score Sheet Corrections’." & vbNewLine & vbNewLine
            w5 = "Press OK to close this race now or CANCEL to close it later."
            MyReply = MessageBox.Show(w2 & w3 & w4 & w5, _
            w1, _
            MessageBoxButtons.OKCancel, _
            MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2)
            If MyReply = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        ' This runs only after every check and the confirmation have passed. An earlier exit
        ' leaves the entered positions unconverted.
        If M3b.Comp.PosMode Then
            For a = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                If tbox_RRE(RaceNum, a).Text <> "" Then
                    ' Position p becomes NumOfLines - p + 1 points, written to both the stored
                    ' value and the text box. Example: with NumOfLines 4, position 1 gives 4
                    ' points and position 3 gives 2.
                    M3b.Comp.OssRRE(iSession, iHeat, RaceNum, a) = CStr((NumOfLines - CInt(tbox_RRE(RaceNum, a).Text)) + 1)
                    tbox_RRE(RaceNum, a).Text = M3b.Comp.OssRRE(iSession, iHeat, RaceNum, a)
                Else
                    ' A blank position is a disqualification and is stored as "0".
                    tbox_RRE(RaceNum, a).Text = "0"
                    M3b.Comp.OssRRE(iSession, iHeat, RaceNum, a) = "0"
                End If
            Next a
        End If

        '********************** we are now ready to close the race and put these number on the points sheet.
        CloseRaceOrPP("Race", RaceNum)

        WriteCompFile(sp_CompFileName)

    End Sub

    'Totals has to be filled in but it does not have to be approved in this procedure
    Private Sub Handler_btn_CloseTotals_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        ' Closes the Totals column of the displayed heat. Only non-emptiness of each Totals box is
        ' checked; the values themselves are not validated.
        Dim iSession As Int32
        Dim iHeat As Int32
        Dim iLine As Integer
        Dim LineFull As Boolean
        Dim w1, w2, w3, w4, w5 As String


        iSession = CurrentlyDisplayedSession
        iHeat = CurrentlyDisplayedHeat

        'Find out if all is filled in
        LineFull = True
        For iLine = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
            If tbox_TRRE(iLine).Text = "" Then
                LineFull = False
            End If
        Next iLine
        If LineFull = False Then
            MessageBox.Show("Please fill in all points for this Totals column before closing.", _
                "Points are missing.", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
            ' Focus goes to the first empty Totals box.
            For iLine = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                If tbox_TRRE(iLine).Text = "" Then
                    tbox_TRRE(iLine).Focus()
                    Exit Sub
                End If
            Next iLine
        Else
            If Not M3b.Comp.OSSTestMode Then 'we only issue the warning if we are not in test mode. Otherwise we would get warnings all the time.

                w1 = "Closing All Races"
                w2 = "Are all points for 'All Races' approved by the referee?" & vbNewLine & vbNewLine
                w3 = "You should not close 'All Races' unless the referee have approved it." & vbNewLine & vbNewLine
                w4 = "If you need to make changes to this heat after it has been closed, you need to do so using the button ’Score Sheet Corrections’." & vbNewLine & vbNewLine
                w5 = "Press OK to close 'All Races' now or CANCEL to close them later."
                Dim MyReply As Windows.Forms.DialogResult
                MyReply = MessageBox.Show(w2 & w3 & w4 & w5, _
                w1, _
                MessageBoxButtons.OKCancel, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button2)
                If MyReply = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If

            ' cR is only read for "Race", so the 0 passed here has no effect.
            CloseRaceOrPP("Totals", 0)
        End If

    End Sub

    ' ******************************************************************************************************************
    ' *** Close RACE or PP
    ' *** 1) Add up everything to all Points and Category Points and fill in the points 
    ' *** 2) Close the race or PP. This includes internally, screen, file and Dat file.
    ' *** 3) If it's a final then we check for Tie-Breaks and reload the heat
    ' *** 4) Save the comp file
    ' ******************************************************************************************************************
    Private Sub CloseRaceOrPP(ByVal ColumnType As String, ByVal cR As Integer)
        'Part 1 Add everything war the first part that we did before. We will do that again.
        Dim iSession As Int32
        ' Callers pass "Race" with the race column, or "Totals" with 0. The routine always works
        ' on CurrentlyDisplayedSession and CurrentlyDisplayedHeat.
        Dim iHeat As Int32
        Dim i As Integer
        Dim TBeFShouldbe As String
        Dim TBeFCurrently_Str As String
        Dim ColDatTBeF() As Integer
        Dim iColDatTBeF As Integer

        Dim CurScrollPos As System.Drawing.Point
        Dim CurScrollPosInt_x As Int32


        iSession = CurrentlyDisplayedSession
        iHeat = CurrentlyDisplayedHeat

        If ColumnType <> "Race" And ColumnType <> "PP" And ColumnType <> "Totals" Then
            MsgBox("Internal Error!")
        End If

        'retrieve current scroll posistion
        CurScrollPos = pnl_FormDataInfo.AutoScrollPosition
        CurScrollPosInt_x = CurScrollPos.X

        'Part 2 Close the race or PP. This includes internally, screen, file and Dat file.

        '++++++++++++ PREPERATION +++++++++
        For i = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
            ' Every line is added up before FillInPositions so that positions follow the updated
            ' totals.
            AddUpOneLine(iSession, iHeat, i, "Both")
        Next i

        FillInPositions(iSession, iHeat)

        'IF we are in Wide screen mode then this race or PP will be written out on the wide screen
        'we only want to write it out once and we shall therefor only do so when there are no open races left.
        'If the and only IF all other races are closed and there is no PP open.

        If OpenRaceNum2(iSession, iHeat) = 1 AndAlso M3b.Comp.OSSAutoUploadMode Then
            AutoUpdateWideScreen(True)
        End If

        AutoUploadCurrentHeat(iSession, iHeat)


        If ColumnType = "Race" Then
            ' Only a race close marks a single column. Totals marks every race Closed instead.
            SetRaceColumnClose(iSession, iHeat, cR, True)
        End If
        If ColumnType = "Totals" Then
            For i = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                tbox_TRRE(i).ReadOnly = True
                tbox_TRRE(i).TabStop = False
                tbox_TRRE(i).BackColor = Me.ColorInputBoxClosed
            Next i
        End If
        If ColumnType = "Totals" Then ' markera alla loppen som Closad
            For i = 1 To M3b.Comp.OsxNumRaces(iSession, iHeat)
                M3b.Comp.OssRS(iSession, iHeat, i) = RaceStatus.Closed
            Next i
        End If

        ' Closing race cR opens race cR + 1, except after the last race.
        If ColumnType = "Race" AndAlso cR < M3b.Comp.OsxNumRaces(iSession, iHeat) Then
            SetRaceColumnOpen(iSession, iHeat, cR + 1)
        End If
        If ColumnType = "Totals" Then ' tar bort knappen
            Me.btn_CloseTotals.Visible = False
        End If

        'we only do any of this if the last race in the heat is closed or if it is closing of the Totals column.
        If M3b.Comp.OssRS(iSession, iHeat, M3b.Comp.OsxNumRaces(iSession, iHeat)) = RaceStatus.Closed Or ColumnType = "Totals" Then
            ' Tie-breaks are only evaluated in the last overall session, the final.
            If M3b.Comp.isLastOverallSession(iSession) Then
                ' let's test if we need to open up the race with the TBeF 
                ReDim ColDatTBeF(M3b.Comp.OssNumLines(iSession, iHeat))
                ' OpenRaceNum2 returns 0 only when no race is Open or NotOpenedYet. A -1 result
                ' also shows an error box.
                If OpenRaceNum2(iSession, iHeat) = 0 Or ColumnType = "Totals" Then ' => last race is closing!
                    CheckForTBeF(iSession, iHeat, TBeFShouldbe, TBeFCurrently_Str, ColDatTBeF)

                    ' TBeFCurrently_Str is one character per line, and all zeros means no tie.
                    ' Example: 4 lines with no tie give "0000".
                    If StrDup(M3b.Comp.OssNumLines(iSession, iHeat), "0") <> TBeFCurrently_Str Then  'if the strings are not the same, then we have a TBeF situation
                        M3b.Comp.TBeF(iHeat) = True
                    Else
                        M3b.Comp.TBeF(iHeat) = False
                    End If
                    ' Positions are cleared and groups are rewritten only when the expected tie
                    ' pattern differs from the current one. An unchanged pattern keeps any
                    ' positions already entered.
                    If TBeFShouldbe <> TBeFCurrently_Str Then 'this means that tiebreak conditions have changed 
                        'so we first Clear any potential errors in the tie-break positions
                        For iColDatTBeF = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                            M3b.Comp.TBeFPos(iHeat, iColDatTBeF) = ""
                            M3b.Comp.TBeFGroup(iHeat, iColDatTBeF) = ColDatTBeF(iColDatTBeF)
                        Next
                        ' Count-back resolution runs only when tpTB0 and OSSCountBack are both
                        ' set. Otherwise the user is only told a tie exists.
                        If tpTB0 And M3b.Comp.TBeF(iHeat) And M3b.Comp.OSSCountBack Then
                            ExecuteCountBackTBeF(iHeat)
                        Else
                            If M3b.Comp.TBeF(iHeat) Then
                                MessageBox.Show("A Tie-Break has occurred in this final.", _
                                    "Tie-Break in Final", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)
                            End If
                        End If

                        ' The heat is reloaded so the cleared tie-break positions and new groups
                        ' are redrawn.
                        LoadHeat(iSession, iHeat)

                    End If

                    ' This runs on every close while a tie exists, not only when the pattern
                    ' changed.
                    If M3b.Comp.TBeF(iHeat) Then
                        CheckTBeFColumns(iSession, iHeat)
                    End If
                Else
                    M3b.Comp.TBeF(iHeat) = False
                End If
            End If

            ' The close-heat test buttons stay disabled while a tie-break is flagged for this
            ' heat. Both instances of each button are updated.
            If Not M3b.Comp.TBeF(iHeat) Then
                xbtn_TestCloseHeat(1).Enabled = True
                xbtn_TestCloseHeat(2).Enabled = True
            End If
            xbtn_TestFill1Race(1).Enabled = False
            xbtn_TestFill1Race(2).Enabled = False
            xbtn_TestFillAllRaces(1).Enabled = False
            xbtn_TestFillAllRaces(2).Enabled = False
        End If

        'Now we shall enable the "ViewResult" button
        xbtn_ViewResults(1).Enabled = True
        xbtn_ViewResults(2).Enabled = True

        '----------NOW WE SAVE. DOESN't that speed up a lot?----------
        AutoSaveOSS()


        'restore scroll position
        pnl_FormDataInfo.AutoScrollPosition = New System.Drawing.Point(Math.Abs(CurScrollPosInt_x), 0)

        Me.Refresh()

        PosFirstFree()

        WriteCompFile(sp_CompFileName)

    End Sub

    Private Sub PrepareCheckForTBeF()


    End Sub

    ''' <summary>
    ''' Returns the first Open race. It returns 0 when no race is Open or NotOpenedYet, and -1 when
    ''' none is Open but some are NotOpenedYet, in which case it also shows an error box. Same rules
    ''' as OpenRaceNum2, but over the status array passed in.
    ''' </summary>
    Private Function OpenRaceNum(ByVal cS As Integer, ByVal cH As Integer, ByVal tmpRaceStatus(,,) As RaceStatus) As Integer
        ' OpenRaceNum finds the first open race and returns its number
        ' Note that in a timing matrix of say "2" races a Race "zero" = PP does not exist.

        Dim iR As Integer
        ' Default is -1 => if race not found
        OpenRaceNum = -1
        For iR = 1 To M3b.Comp.OsxNumRaces(cS, cH)
            If tmpRaceStatus(cS, cH, iR) = RaceStatus.Open Then
                OpenRaceNum = iR
                Exit Function
            End If
        Next iR
        'Conditions may have arisen when there is no open race at all, but neither are all races closed. 

        'First we set it to zero to find out if all races have been closed.
        If OpenRaceNum = -1 Then
            OpenRaceNum = 0
            For iR = 1 To M3b.Comp.OsxNumRaces(cS, cH)
                If tmpRaceStatus(cS, cH, iR) = RaceStatus.NotOpenedYet Then
                    OpenRaceNum = -1
                    Exit Function
                End If
            Next iR
        End If

        If OpenRaceNum = -1 Then
            MsgBox("Internal Error, OpenRaceNum = -1!")
        End If


    End Function

    ''' <summary>
    ''' Same rules as OpenRaceNum, reading M3b.Comp.OssRS. Callers get the error box as a side
    ''' effect whenever the result is -1.
    ''' </summary>
    Private Function OpenRaceNum2(ByVal cS As Integer, ByVal cH As Integer) As Integer
        ' OpenRaceNum2 finds the first open race and returns its number
        ' Note that in a timing matrix of say "2" races a Race "zero" = PP does not exist.

        Dim iR As Integer
        ' Default is -1 => if race not found
        OpenRaceNum2 = -1
        For iR = 1 To M3b.Comp.OsxNumRaces(cS, cH)
            If M3b.Comp.OssRS(cS, cH, iR) = RaceStatus.Open Then
                OpenRaceNum2 = iR
                Exit Function
            End If
        Next iR

        If OpenRaceNum2 = -1 Then
            OpenRaceNum2 = 0
            For iR = 1 To M3b.Comp.OsxNumRaces(cS, cH)
                If M3b.Comp.OssRS(cS, cH, iR) = RaceStatus.NotOpenedYet Then
                    OpenRaceNum2 = -1
                    Exit Function
                End If
            Next iR
        End If

        If OpenRaceNum2 = -1 Then
            MsgBox("Internal Error, OpenRaceNum = -1!")
        End If
    End Function

    ' ******************************************************************************************************************
    ' *** Closes Heat
    ' *** 1) We check that the Active Heat can be closed and that all Tie-Breaks of a final are resolved.
    ' *** 2) The user confirms the closing.
    ' *** 3) We close the Heat and save the comp file
    ' ******************************************************************************************************************
    Private Sub btn_CloseHeat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_CloseHeat.Click
        Dim iSession As Int32
        Dim iHeat As Int32
        Dim iLine As Integer
        Dim tmpReadyToClose As Boolean
        Dim w0 As String
        Dim w1 As String
        Dim w2 As String
        Dim w3, w4 As String
        Dim sType As String 'session type


        iSession = CurrentlyDisplayedSession
        iHeat = CurrentlyDisplayedHeat

        'Make a check if it's possible to Close the Heat at this time and place 
        If M3b.Comp.isSession(iSession) Then
            sType = "Heat"
        ElseIf M3b.Comp.isSemiFinal(iSession) Then
            sType = "Semi-Final"
        ElseIf M3b.Comp.isFinal(iSession) Then
            sType = "Final"
        End If

        If M3b.Comp.isSession(iSession) Or M3b.Comp.isSemiFinal(iSession) Or M3b.Comp.isFinal(iSession) Then
            ' For an Active heat the order matters. Partial points refuse the close, no points
            ' reset the heat, and then every race must be closed.
            If M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.Active Then
                If M3b.Comp.HeatHasSomePoints(iSession, iHeat) Then
                    w0 = "Close not Possible (" & CStr(iSession) & "," & CStr(iHeat) & ")"
                    w1 = "Points have already been added to this " & sType & "." & vbNewLine & vbNewLine
                    w2 = "Before this " & sType & " can be closed all points for all races must be added or deleted."
                    ' w3 and w4 are still Nothing here, which & treats as empty text.
                    MsgBox(w1 & w2 & w3 & w4, MsgBoxStyle.Information, w0)
                    Exit Sub
                ElseIf M3b.Comp.HeatHasNoPoints(iSession, iHeat) Then
                    w0 = sType & " will be Closed (" & CStr(iSession) & "," & CStr(iHeat) & ")"
                    w1 = "This " & sType & " will be reset to 'Not Opened Yet'." & vbNewLine & vbNewLine
                    w2 = "You may have to manually open the " & sType & " you intend to run next."
                    MsgBox(w1 & w2 & w3 & w4, MsgBoxStyle.Information, w0)
                    ' A heat without points is not closed. It returns to NotOpenedYet and is saved
                    ' right away.
                    M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.NotOpenedYet
                    LoadHeat(iSession, iHeat)
                    RegistrateUserInput()
                    WriteCompFile(sp_CompFileName)
                    Exit Sub
                ElseIf Not M3b.Comp.AllRacesClosed(iSession, iHeat) Then
                    'This a weird conditions as if somebody attempts to get us here
                    w0 = "Close not Possible (" & CStr(iSession) & "," & CStr(iHeat) & ")"
                    w1 = "Not all races are closed in this " & sType & "." & vbNewLine & vbNewLine
                    w2 = "Before this " & sType & " can be closed all races must be closed."
                    MsgBox(w1 & w2 & w3 & w4, MsgBoxStyle.Information, w0)
                    Exit Sub
                End If
            End If
        Else
            'Internal Error
            MsgBox("Internal Error. Not a leagal session type.")
        End If

        ' Only an Active heat can reach the confirmation below.
        If M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.Closed Or M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.ClosedSorted Then
            MsgBox("This Heat is already closed")
            Exit Sub
        ElseIf M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.NotOpenedYet Then
            MsgBox("This Heat can not be opened yet")
            Exit Sub
        End If

        'BEFORE we can close a final we must solve all the Tie-Breaks
        If M3b.Comp.isLastOverallSession(iSession) AndAlso (M3b.Comp.OssHS(iSession, iHeat) = HeatStatus.Active) AndAlso M3b.Comp.HeatHasAllPoints(iSession, iHeat) Then
            If M3b.Comp.TBeF(iHeat) Then
                For iLine = 1 To M3b.Comp.OssNumLines(iSession, iHeat)
                    ' In a final, every line in a tie group (group > 0) needs a tie-break position
                    ' before the heat can close.
                    If GPC_StrToInt(M3b.Comp.TBeFGroup(iHeat, iLine)) > 0 AndAlso (M3b.Comp.TBeFPos(iHeat, iLine) = "") Then
                        w0 = "Close not Possible (TBeF) (" & CStr(iSession) & "," & CStr(iHeat) & ")"
                        w1 = "This Final has an unresolved Tie-Break." & vbNewLine & vbNewLine
                        w2 = "Before this Final can be closed all the open Tie-Break positions must be resolved." & vbNewLine & vbNewLine
                        MsgBox(w1 & w2 & w3 & w4, MsgBoxStyle.Information, w0)
                        Exit Sub
                    End If
                Next iLine
            End If
        End If

        tmpReadyToClose = False

        w0 = "Closing this Heat"
        w1 = "                 **** WARNING! ****" & vbNewLine & vbNewLine
        w2 = "Be certain that ALL info entered for this heat are approved by the referee before closing." & vbNewLine & vbNewLine
        w3 = "Once this Heat is closed you will not be able to do any changes to the Race Results or Penalty Points using the Online Score Sheet panel. Corrections may be done using the button named 'Score Sheet Corrections'." & vbNewLine & vbNewLine
        w4 = "Write 'CLOSE' and press OK to CLOSE this Heat."
        ' Test mode closes without the typed confirmation.
        If M3b.Comp.OSSTestMode Then
            tmpReadyToClose = True
        ElseIf (InputBox(w1 & w2 & w3 & w4, w0).ToLower = "close") Then
            tmpReadyToClose = True
        End If

        If tmpReadyToClose Then
            ' Wide screen and detailed results are pushed before CloseHeat, and only in
            ' auto-upload mode.
            If M3b.Comp.OSSAutoUploadMode Then
                AutoUpdateWideScreen(False)

            End If

            If M3b.Comp.OSSAutoUploadMode Then
                AutoUploadDetailedResults(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
            End If

            CloseHeat()

            WriteCompFile(sp_CompFileName)
        End If

    End Sub

    Private Sub btn_CloseHeat_Click_OLD(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Unlike btn_CloseHeat_Click, this runs no status or tie-break checks, asks for no
    ''' confirmation and does not call WriteCompFile.
    ''' </summary>
    Private Sub Handler_btn_TestCloseHeat_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        If M3b.Comp.OSSAutoUploadMode Then
            AutoUpdateWideScreen(False)
        End If

        If M3b.Comp.OSSAutoUploadMode Then
            AutoUploadDetailedResults(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        End If

        CloseHeat()
    End Sub

End Class
