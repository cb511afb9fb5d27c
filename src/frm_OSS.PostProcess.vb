' Rebuilds the competition after a page has been shown. It reloads every per-unit array from ChOss
' into Comp and normalises heat schedule fields and per-heat PP flags. It then recalculates only
' the units whose digit appears in UnitToReCalculate and that have saved updates, or every unit
' when CFtoFinals is set. Each recalculated heat runs UpdateCF, AddUpOneLine per line,
' FillInPositions and an optional SortHeat, and closed units then go through FindSessionResults.
' Session and semi-final tie-breaks (TB1/TB2) and end-of-final tie-breaks (TBeF) are then
' rechecked. Finally the session buttons are rebuilt, closed heats are dumped, the chosen heat or
' tie-break is reloaded and the competition file is written.
Partial Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the ChOss snapshot and writes into Comp and into form-level state.
    ''' CurrentlyDisplayedSession, CurrentlyDisplayedHeat and CurrentlyDisplayedTB are set along the
    ''' way and decide at the end whether LoadHeat or LoadTieBreak runs.
    ''' </summary>
    Private Sub ChOssFormsPostProcess()

        '//////////////////// 3_ReCalcUnit10_Start //////////////////////

        'Closing the same form during or at the end of this procesure does not work, so we use a global variable instead.
        '1st Argument = FormToClose, 2nd Argument = UnitWantsToClose
        ReleaseOpenForms1(Me.Name, 1, False, False, False, False, False, True)

        ' Both warning flags are switched on at the start of every call, before any recalculation,
        ' whichever branch runs later.
        Comp.ApWarnUserAboutTpiUpdates = True
        Comp.ArWarnUserAboutTpiUpdates = True

        'This procedure is meant to be called AFTER a single page (Session, SF, Final or Tie-Break is fully displayed).
        'If executed before the display of the page is completed than the OSSupdate.txt logfile could lead to an endless loop

        Dim CalculateoneF As Boolean
        Dim CalculateoneS As Boolean
        Dim CalculateoneH As Boolean
        Dim j As Integer
        Dim k As Integer

        ' One string per heat of the last final, indexed from 1 like the loops below, so element 0
        ' stays Nothing.
        Dim NewFinalNames(Comp.OssNumHeats(Comp.LastFinal())) As String

        Dim i As Integer
        Dim TBnum As Integer
        Dim SCF As Boolean
        Dim SFnalToBeCalculated As Boolean
        Dim SSFnalToBeCalculated As Boolean
        Dim Sstring As String
        Dim HeatText As String

        Dim UpdateType As String
        Dim firstX As Integer
        Dim lastX As Integer
        Dim f As Integer
        Dim g As Integer

        Dim tempPosition As String(,,)
        Dim tempUnitID As String(,,)

        Dim j1 As Integer
        Dim k1 As Integer
        Dim PosUnitMatch As Boolean

        ' Captures the tie-break groups of the last final before the Reset calls below replace
        ' TBeFGroup. If GPC_StrToInt gives 1, 1 and 0 for a heat's three lines, that heat's string
        ' becomes "110".
        For j = 1 To Comp.OssNumHeats(Comp.LastFinal())
            For k = 1 To Comp.OssNumLines(Comp.LastFinal(), j)
                NewFinalNames(j) = NewFinalNames(j) & GPC_StrToInt(Comp.TBeFGroup(j, k))
            Next
        Next

        '   ResetAllUnits.  From Recalc InputData
        Comp.ResetUnitIDs(ChOss.AllUnitIDs())
        Comp.ResetUnitNames(ChOss.AllUnitNames())
        Comp.ResetOssNumHeats(ChOss.AllNumHeats())
        Comp.ResetOsxNumRaces(ChOss.AllNumRaces())
        Comp.ResetOssNumLines(ChOss.AllNumLines())
        Comp.ResetOssDraw(ChOss.AllDraw())
        Comp.ResetOssRRE(ChOss.AllRRE())
        Comp.ResetOssRRS(ChOss.AllRRS())
        Comp.ResetOssPP(ChOss.AllPP())
        Comp.ResetOssTotal(ChOss.AllTotal())
        Comp.ResetOssCF(ChOss.AllCF())
        Comp.ResetOssGT(ChOss.AllGT())
        Comp.ResetOssPos(ChOss.AllPos())
        Comp.ResetTBeF(ChOss.AllTBeF())
        Comp.ResetTBeFPos(ChOss.AllTBeFPos())
        Comp.ResetTBeFGroup(ChOss.AllTBeFGroup())
        Comp.ResetOsxAdvancedRacesMode(ChOss.AllAdvancedRacesMode())
        Comp.ResetOsxRaces(ChOss.AllRaces())
        Comp.ResetOssHS(ChOss.AllHS())
        Comp.ResetOssRS(ChOss.AllRS())

        MaxUsedHeats = ChOss.MaxUsedHeats()
        MaxUsedRaces = ChOss.MaxUsedRaces()
        MaxUsedLines = ChOss.MaxUsedLines()

        TBnum = 3

        ' Final letters are only rebuilt when at least one final exists, starting from the first
        ' final's unit index.
        If Comp.NumFinals > 0 Then
            '   Copy Final names that are already in use
            ReCreateFinalLetters(Comp.FirstFinal())
        End If

        ' ReDim Preserve keeps existing values, but Visual Basic only lets it change the last
        ' dimension. TotNumSessions must therefore match the current first bound, or the statement
        ' fails at run time.
        ReDim Preserve SesPreResUnitID(Comp.TotNumSessions(), Comp.MaxUsedTPIs())
        ReDim Preserve SesPreResPoints(Comp.TotNumSessions(), Comp.MaxUsedTPIs())

        Comp.ClearDict("OSSTPICustomID")

        ' Normalises the schedule of every session, semi-final and final heat. In Visual Basic a
        ' Nothing string compares equal to "", so both cases end up stored as "".
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For j = 1 To Comp.OssNumHeats(i)
                If (Comp.HeatStartWeekday(i, j) = "" Or Comp.HeatStartWeekday(i, j) = Nothing) Then
                    Comp.HeatStartWeekday(i, j) = ""
                End If
                ' Start times earlier than a hundred years ago are clamped to exactly now minus a
                ' hundred years. For example, a default DateTime in year 1 becomes that floor
                ' value.
                If Comp.HeatStartTime(i, j) < DateTime.Now.AddYears(-100) Then
                    Comp.HeatStartTime(i, j) = DateTime.Now.AddYears(-100)
                End If
                If (Comp.HeatArena(i, j) = "" Or Comp.HeatArena(i, j) = Nothing) Then
                    Comp.HeatArena(i, j) = ""
                End If
            Next
        Next

        '   Update OssUsePP ( = HeatHasPP(s, h) )
        For i = 1 To MaxUsedSessions
            ' OssUsePP is true for a heat only if at least one line has a non-empty PP after "0"
            ' has been blanked. For example, lines "0", "" and "3" become "", "" and "3", and the
            ' heat is flagged.
            For j = 1 To Comp.OssNumHeats(i)
                Comp.OssUsePP(i, j) = False
                For k = 1 To Comp.OssNumLines(i, j)
                    If Comp.OssPP(i, j, k) = "0" Then Comp.OssPP(i, j, k) = ""
                    If Comp.OssPP(i, j, k) <> "" Then Comp.OssUsePP(i, j) = True
                Next
            Next
        Next

        UploadLiveStream1()

        ' The three hat colour dictionaries are emptied and then refilled per line number from the
        ' saved predefined sequences, so line i always takes sequence entry i.
        Comp.ClearDict("OSSTPIHatColor")
        Comp.ClearDict("OSSTPIHatColName")
        Comp.ClearDict("OSSTPIHatColShortCode")

        '   Now copy the colour choices that the user has made and saved.
        For i = 1 To MaxUsedLines
            Comp.OSSTPIHatColor(i) = spPreDefHatColSeqColour(i)
            Comp.OSSTPIHatColName(i) = spPreDefHatColSeqName(i)
            Comp.OSSTPIHatColShortCode(i) = spPreDefHatColSeqShortCode(i)
        Next

        CalculateoneH = False
        CalculateoneS = False
        CalculateoneF = False

        ' UnitToReCalculate is read as a string of digits: 1 for sessions, 2 for the semi-final, 3
        ' for finals. For example, "13" asks for sessions and finals, but each flag also needs
        ' ChOss.SavedUpdatesInUnit for that unit.
        If CStr(Comp.UnitToReCalculate()).Contains("1") And ChOss.SavedUpdatesInUnit(1) = True Then
            CalculateoneH = True
        End If
        If CStr(Comp.UnitToReCalculate()).Contains("2") And ChOss.SavedUpdatesInUnit(2) = True Then
            CalculateoneS = True
        End If
        If CStr(Comp.UnitToReCalculate()).Contains("3") And ChOss.SavedUpdatesInUnit(3) = True Then
            CalculateoneF = True
        End If

        '   This is the actual recalculation of an already existing session. Either because Level = 1 typing in Session, or CalculateSF, or CalculateFinals are True
        If (Comp.CFtoFinals = True Or CalculateoneH = True Or CalculateoneS = True Or CalculateoneF = True) Then

            SCF = False

            ' CFtoFinals ignores the per-unit flags and walks every unit from the first session to
            ' the last final.
            If (Comp.CFtoFinals = True) Then
                If tpAutoTest Then MsgBox("Recalculating all Sessions and Finals", vbOKOnly, "Recalc_Sessions_Finals")
                For i = Comp.FirstSession() To Comp.LastFinal()
                    Sstring = Comp.SessionStatus(i)
                    ' Units with any other status are skipped entirely.
                    If (Sstring = "Closed") Or (Sstring = "OpenNotStarted") Or (Sstring = "OpenStarted") Then
                        For j = 1 To Comp.OssNumHeats(i)
                            ' Only Closed, ClosedSorted and Active heats are touched. Among these,
                            ' heats whose HeatOpenStatus is OpenNotStarted get UpdateCF but no
                            ' totals or positions.
                            If (Comp.OssHS(i, j) = HeatStatus.Closed) Or (Comp.OssHS(i, j) = HeatStatus.ClosedSorted) Or (Comp.OssHS(i, j) = HeatStatus.Active) Then

                                If Comp.hasCF(i) Then UpdateCF(i, j)
                                If (Comp.HeatOpenStatus(i, j) <> "OpenNotStarted") Then
                                    For k = 1 To Comp.OssNumLines(i, j)
                                        ' Every line's total is added up before FillInPositions,
                                        ' because positions are ranked from those totals.
                                        AddUpOneLine(i, j, k, "BackGroundOnly")
                                    Next
                                    FillInPositions(i, j)
                                    ' Sorting is applied only when tpTB0 is on and the heat was
                                    ' closed as sorted.
                                    If tpTB0 AndAlso Comp.OssHS(i, j) = HeatStatus.ClosedSorted Then SortHeat(i, j)
                                End If
                            End If
                        Next
                        ' Unit results are derived only for units that are fully closed.
                        If Sstring = "Closed" Then FindSessionResults(i)

                        ' With Seeding, a closed session can reseed the next one, but only if that
                        ' next unit is a session that is populated, not started and
                        ' OpenNotStarted, and ChOss.ReSeed is set. For example, if session 2 is
                        ' closed and session 3 is populated but untouched, session 3 is reseeded.
                        ' The i < NumSessions test keeps i + 1 inside the sessions.
                        If Comp.DrawMode = "Seeding" AndAlso Sstring = "Closed" AndAlso i < Comp.NumSessions AndAlso Comp.SessionStatus(i + 1) = "OpenNotStarted" AndAlso (Comp.isSession(i + 1)) AndAlso (Comp.SessionPopulated(i + 1) And Comp.SessionStarted(i + 1) = False) Then
                            If (ChOss.ReSeed = True) Then
                                PopulateSeedingNextSession(i + 1)
                            End If
                        End If
                    End If
                Next
                SCF = True

            Else

                ' The three flags are tested independently here, so one call can recalculate
                ' sessions, the semi-final and finals, in that order.
                If CalculateoneH = True Then

                    ' Same per-heat steps as the CFtoFinals branch, limited to units from the
                    ' first to the last session.
                    If tpAutoTest Then MsgBox("Recalculating the Sessions only", vbOKOnly, "Recalc_Sessions")
                    For i = Comp.FirstSession() To Comp.LastSession()
                        Sstring = Comp.SessionStatus(i)
                        If (Sstring = "Closed") Or (Sstring = "OpenNotStarted") Or (Sstring = "OpenStarted") Then
                            For j = 1 To Comp.OssNumHeats(i)
                                If (Comp.OssHS(i, j) = HeatStatus.Closed) Or (Comp.OssHS(i, j) = HeatStatus.ClosedSorted) Or (Comp.OssHS(i, j) = HeatStatus.Active) Then
                                    If Comp.hasCF(i) Then UpdateCF(i, j)
                                    If (Comp.HeatOpenStatus(i, j) <> "OpenNotStarted") Then

                                        For k = 1 To Comp.OssNumLines(i, j)
                                            AddUpOneLine(i, j, k, "BackGroundOnly")
                                        Next
                                        FillInPositions(i, j)
                                        If tpTB0 AndAlso Comp.OssHS(i, j) = HeatStatus.ClosedSorted Then SortHeat(i, j)
                                    End If
                                End If
                            Next
                            If Sstring = "Closed" Then FindSessionResults(i)

                            If Comp.DrawMode = "Seeding" AndAlso Sstring = "Closed" AndAlso i < Comp.NumSessions AndAlso Comp.SessionStatus(i + 1) = "OpenNotStarted" AndAlso (Comp.isSession(i + 1)) AndAlso (Comp.SessionPopulated(i + 1) And Comp.SessionStarted(i + 1) = False) Then
                                If (ChOss.ReSeed = True) Then
                                    PopulateSeedingNextSession(i + 1)
                                End If
                            End If
                        End If
                    Next
                    SCF = True

                End If

                If CalculateoneS = True Then
                    If tpAutoTest Then MsgBox("Recalculating the Semi-Finals only", vbOKOnly, "Recalc_Semi-Finals")
                    ' Only the first semi-final unit is handled, and every one of its heats is
                    ' recalculated whatever its status.
                    Sstring = Comp.SessionStatus(Comp.FirstSemiFinal())
                    For j = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())

                        If Comp.hasCF(Comp.FirstSemiFinal()) Then UpdateCF(Comp.FirstSemiFinal(), j)

                        For k = 1 To Comp.OssNumLines(Comp.FirstSemiFinal(), j)
                            AddUpOneLine(Comp.FirstSemiFinal(), j, k, "BackGroundOnly")
                        Next
                        FillInPositions(Comp.FirstSemiFinal(), j)
                        If (tpTB0 AndAlso Comp.OssHS(Comp.FirstSemiFinal(), j) = HeatStatus.ClosedSorted) Then SortHeat(Comp.FirstSemiFinal(), j)
                    Next
                    If Sstring = "Closed" Then FindSessionResults(Comp.FirstSemiFinal())

                    SCF = True

                End If

                If CalculateoneF = True Then

                    Dim AFinalWasUpdated As Boolean = False

                    For i = Comp.FirstFinal() To Comp.LastFinal()
                        ' FinalStarted, SavedUpdatesInFinal and RecalcFinal are all indexed by
                        ' heat number j, and a final heat is recalculated only when all three are
                        ' true.
                        Dim StartedFinals() As Boolean = Comp.FinalStarted()
                        Sstring = Comp.SessionStatus(i)
                        For j = 1 To Comp.OssNumHeats(i)

                            If (StartedFinals(j) And ChOss.SavedUpdatesInFinal(j) And ChOss.RecalcFinal(j)) Then
                                If Comp.hasCF(i) Then UpdateCF(i, j)
                                For k = 1 To Comp.OssNumLines(i, j)
                                    AddUpOneLine(i, j, k, "BackGroundOnly")
                                Next
                                FillInPositions(i, j)
                                If tpTB0 AndAlso Comp.OssHS(i, j) = HeatStatus.ClosedSorted Then SortHeat(i, j)

                                If tpAutoTest Then
                                    AFinalWasUpdated = True
                                    HeatText = Comp.HeatDesc(i, j, Comp.OssNumHeats(i), True, False, False, False)
                                    If (Comp.NumFinals = 1) Then
                                        MsgBox("Recalculating the " & HeatText & ".", vbOKOnly, "Recalc_" & HeatText)
                                    ElseIf (Comp.NumFinals = 2) Then
                                        'THE AIM IS TO FIND OUT IF THIS IS FINAL NO 1 OR NO 2
                                        k = i - Comp.NumSessions - Comp.NumSemiFinals
                                        MsgBox("Recalculating the " & CStr(k) & ". " & HeatText & ".", vbOKOnly, "Recalc_" & CStr(k) & "." & HeatText)
                                    End If
                                End If

                            End If
                        Next
                        If Sstring = "Closed" Then FindSessionResults(i)
                    Next
                    ' Reports only in test mode, when no final heat met the three conditions.
                    If tpAutoTest AndAlso (AFinalWasUpdated = False) Then MsgBox("No Recalculating done (Fin)", vbOKOnly, "Recalc_Nothing")
                    SCF = True
                End If
            End If

            ' TB1/TB2 recalculation runs only outside CFtoFinals, and only when all sessions are
            ' closed or the semi-final is closed.
            If (Comp.CFtoFinals = False) Then
                If ((CalculateoneH = True) And (Comp.AllSessionsClosed() = True)) Or ((CalculateoneS = True) And (Comp.SemiFinalClosed() = True)) Then

                    If tpAutoTest Then
                        If CalculateoneF = True Then
                            MsgBox("Inside TB1 & TB2 recalc, but calculateFinals are True!", vbOKOnly, Nothing)
                        End If
                    End If

                    'firstX = 1 means TB1, = 2 means TB2
                    If CalculateoneH = True Then
                        UpdateType = "SessionsEnded"
                        If Comp.NumSemiFinals = 1 Then
                            firstX = 1
                            lastX = Comp.NumSessions
                            If tpAutoTest Then MsgBox("Recalculating TB1 for Sessions", vbOKOnly, "Recalc_Sessions_TB1")
                        ElseIf (Comp.NumSemiFinals = 0) Then
                            firstX = 2
                            lastX = Comp.NumSessions + Comp.NumSemiFinals
                            If tpAutoTest Then MsgBox("Recalculating TB2 for Sessions", vbOKOnly, "Recalc_Sessions_TB2")
                        Else
                            MsgBox("Internal TB ERROR 1!", vbCritical, "Internal ERROR")
                        End If
                    ElseIf CalculateoneS = True Then
                        ' The semi-final always feeds TB2 over sessions plus the semi-final. For
                        ' example, 4 sessions and 1 semi-final give firstX 2 and lastX 5.
                        UpdateType = "SemiFinalEnded"
                        firstX = 2
                        lastX = Comp.NumSessions + Comp.NumSemiFinals
                        If tpAutoTest Then MsgBox("Recalculating TB2 for SFs", vbOKOnly, "Recalc_SFs_TB2")
                    End If

                    ' The first dimension runs from 0 to 2, so firstX, which is 1 or 2, indexes it
                    ' directly.
                    ReDim tempPosition(2, TB_Pos.GetUpperBound(1), TB_Pos.GetUpperBound(2))
                    ReDim tempUnitID(2, TB_UnitID.GetUpperBound(1), TB_UnitID.GetUpperBound(2))

                    '   The tempUnitID and tempPosition hold the TB positions from before CalculateTieBreaks runs
                    If (CalculateoneH = True Or CalculateoneS = True) AndAlso (TB_Exists(firstX) = True) Then
                        For f = 1 To 2
                            For g = 1 To TB_NumGroups(firstX)
                                For j = 1 To TB_NumTPIinGroups(firstX, g)
                                    tempPosition(f, g, j) = TB_Pos(f, g, j)
                                    tempUnitID(f, g, j) = TB_UnitID(f, g, j)
                                Next
                            Next
                        Next
                    End If

                    CalculateTieBreaks(firstX, lastX)

                    ' A fresh tie-break is marked Active with every group unprocessed, the names
                    ' that depend on it are repopulated, and its panel is built.
                    If TB_Exists(firstX) = True Then

                        TB_Status(firstX) = TBStatus.Active
                        For i = 1 To TB_NumGroups(firstX)
                            TB_Processed(firstX, i) = False
                        Next

                        ' Semi-final names are only repopulated for TB1, because TB2 comes after
                        ' the semi-final.
                        If firstX = 1 Then PopulateTPISemiFinalNames5()
                        PopulateTPIFinalNames5(UpdateType)
                        BuildTieBreakPanel(firstX)

                        ' Active heats in later units are returned to NotOpenedYet unless
                        ' FinalStarted is true for that heat index, which keeps play from
                        ' continuing past an open tie-break.
                        For i = lastX + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
                            For j = 1 To Comp.OssNumHeats(i)
                                If Comp.OssHS(i, j) = HeatStatus.Active And Not Comp.FinalStarted()(j) Then Comp.OssHS(i, j) = HeatStatus.NotOpenedYet
                            Next
                        Next

                        '   THIS IS THE EXEC COUNTBACK
                        If (Comp.OSSCountBack = True) Then ExecuteCountBackTB1TB2(firstX)

                        ' Session 0 makes the end of this method load tie-break firstX instead of
                        ' a heat.
                        CurrentlyDisplayedSession = 0
                        CurrentlyDisplayedTB = firstX

                    Else
                        ' With no tie-break, the next page depends on the semi-final setup. With
                        ' no semi-final, the finals are populated. With an unstarted semi-final,
                        ' it is populated. With a closed semi-final, the finals are populated.
                        If Comp.NumSemiFinals = 0 Then
                            If (Not (Comp.AllSessionsClosed() = True And Comp.FinalsStarted() = False)) Then
                                MsgBox("XXX1", vbCritical, "XXX1")
                            End If
                            PopulateTPIFinalNames5(UpdateType)
                            ' The last heat of the first unit after the sessions is reset to
                            ' NotOpenedYet.
                            Comp.OssHS(Comp.NumSessions + 1, Comp.OssNumHeats(Comp.NumSessions + 1)) = HeatStatus.NotOpenedYet
                            CurrentlyDisplayedSession = Comp.NumSessions
                            CurrentlyDisplayedHeat = Comp.OssNumHeats(Comp.NumSessions)
                        ElseIf (Comp.NumSemiFinals = 1 And Comp.SemiFinalsStarted() = False) Then
                            If (Not (Comp.AllSessionsClosed() = True And Comp.SemiFinalsStarted() = False)) Then
                                MsgBox("XXX2", vbCritical, "XXX2")
                            End If
                            PopulateTPISemiFinalNames5()
                            CurrentlyDisplayedSession = Comp.NumSessions + 1
                            CurrentlyDisplayedHeat = 1
                            If (Comp.LowerFinals = True) Then PopulateTPIFinalNames5(UpdateType)
                        ElseIf (Comp.NumSemiFinals = 1 And Comp.SemiFinalClosed() = True And Comp.FinalsStarted() = False) Then
                            If (Not (Comp.AllSessionsClosed() = True And Comp.SemiFinalClosed() = True And Comp.FinalsStarted() = False)) Then
                                MsgBox("XXX3", vbCritical, "XXX3")
                            End If
                            PopulateTPIFinalNames5(UpdateType)
                            Comp.OssHS(Comp.NumSessions + 2, Comp.OssNumHeats(Comp.NumSessions + 2)) = HeatStatus.NotOpenedYet
                            CurrentlyDisplayedSession = Comp.NumSessions + 1
                            CurrentlyDisplayedHeat = Comp.OssNumHeats(Comp.NumSessions + 1)
                            ' With LowerFinals, the B final is calculated once the semi-final is
                            ' closed.
                            If (Comp.LowerFinals = True) Then CalculateBfinal()
                        Else
                            MsgBox("Internal TB ERROR 3!", vbCritical, "Internal ERROR")
                        End If

                        ' TB 0 together with a session number greater than 0 means a heat is
                        ' reloaded at the end.
                        CurrentlyDisplayedTB = 0

                    End If

                    '   THE RESTORATION WORK   START
                    '   Restores the TB positions stored before the tie-breaks were recalculated
                    If TB_Exists(firstX) = True Then
                        PosUnitMatch = True
                        If TB_UnitID.GetUpperBound(1) <> tempUnitID.GetUpperBound(1) Then
                            PosUnitMatch = False
                        End If
                        If TB_UnitID.GetUpperBound(2) <> tempUnitID.GetUpperBound(2) Then
                            PosUnitMatch = False
                        End If
                        If PosUnitMatch = True Then
                            For j1 = 1 To TB_NumGroups(firstX)
                                For k1 = 1 To TB_NumTPIinGroups(firstX, j1)
                                    If TB_UnitID(firstX, j1, k1) <> tempUnitID(firstX, j1, k1) Then
                                        PosUnitMatch = False
                                    End If
                                Next
                            Next
                        End If

                        If PosUnitMatch = True Then
                            For i = 1 To TB_NumGroups(firstX)
                                For j = 1 To TB_NumTPIinGroups(firstX, i)
                                    TB_Pos(firstX, i, j) = tempPosition(firstX, i, j)
                                    ' Both the stored position and the combo box text are set, so
                                    ' the panel shows the restored value.
                                    cbox_TB_Pos(firstX, i, j).Text = tempPosition(firstX, i, j)
                                Next
                            Next
                        End If
                    End If
                    '   THE RESTORATION WORK   END

                End If
            End If

            SFnalToBeCalculated = False
            SSFnalToBeCalculated = False

            ' Under CFtoFinals, TBeF is checked with no finals once all session races are closed,
            ' or with finals once the first final heat has finished. Without CFtoFinals, only
            ' CalculateoneF triggers it.
            If (Comp.CFtoFinals = True) And (Comp.NumFinals = 0) And (Comp.AllSessionRacesClosed()) Then
                SFnalToBeCalculated = True
            End If

            If (Comp.CFtoFinals = True) And (Comp.NumFinals > 0) And (Comp.FinalFinished()(1) = True) Then
                SSFnalToBeCalculated = True
            End If

            If (SFnalToBeCalculated = True) Or (SSFnalToBeCalculated = True) Or (CalculateoneF = True) Then
                If tpAutoTest AndAlso ((CalculateoneH = True) Or (CalculateoneS = True)) Then
                    MsgBox("Inside TBeF recalc, but calculateSessions Or calculateSemiFinal are True!", vbOKOnly, Nothing)
                End If

                Dim SomeFinalWasUpdated As Boolean = False

                For i = 1 To Comp.OssNumHeats(Comp.LastFinal())
                    ' The forced flags recheck every heat of the last final. Otherwise a heat
                    ' needs saved updates, a finished final and RecalcFinal.
                    If (SFnalToBeCalculated = True) Or (SSFnalToBeCalculated = True) Or (ChOss.SavedUpdatesInFinal(i) = True And Comp.FinalFinished()(i) = True And ChOss.RecalcFinal(i) = True) Then
                        If tpAutoTest Then
                            Dim FinalText As String = Comp.HeatDesc(Comp.LastFinal(), i, Comp.OssNumHeats(Comp.LastFinal()), True, False, False, False)
                            MsgBox("Recalculating TBeF for " + FinalText + ".", vbOKOnly, "Recalc_TBeF_" + FinalText)
                        End If

                        '   We clear TBeFPos & TBeFGroup PRIOR to checks for TBeF
                        Comp.TBeF(i) = False
                        For j = 1 To Comp.OssNumLines(Comp.LastFinal(), i)
                            Comp.TBeFPos(i, j) = ""
                            Comp.TBeFGroup(i, j) = ""
                        Next

                        Dim AnyTBeF As String = Nothing
                        Dim TBeFGroupList(Comp.OssNumLines(Comp.LastFinal(), i)) As Integer
                        Call CheckForTBeF(Comp.LastFinal(), i, "Not Used", AnyTBeF, TBeFGroupList)
                        ' AnyTBeF is compared with one "0" per line. For example, "000" for three
                        ' lines means no tie, and anything else marks the heat as tied and copies
                        ' its groups.
                        If StrDup(Comp.OssNumLines(Comp.LastFinal(), i), "0") <> AnyTBeF Then
                            Comp.TBeF(i) = True

                            For j = 1 To Comp.OssNumLines(Comp.LastFinal(), i)
                                Comp.TBeFGroup(i, j) = CStr(TBeFGroupList(j))
                            Next

                            ' Countback resolves the tie only when OSSCountBack and tpTB0 are both
                            ' on. Otherwise the heat is reopened as Active and the user is told.
                            If Comp.TBeF(i) AndAlso Comp.OSSCountBack AndAlso tpTB0 Then
                                ExecuteCountBackTBeF(i)
                            Else
                                Comp.OssHS(Comp.LastFinal(), i) = HeatStatus.Active
                                If Comp.TBeF(i) = True Then MessageBox.Show("A Tie-Break has occurred in this final.", "Tie-Break in Final", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                Next

            End If

        Else
            If tpAutoTest Then MsgBox("No Recalculating done (All)", vbOKOnly, "Recalc_Nothing")
        End If

        ' The buttons are rebuilt after the heat statuses above have changed, so they reflect the
        ' new state.
        CreateSessionButtonPanel()
        RePositionSessionButtonPanel()

        RegistrateUserInput()

        '   Dump info to the OssUpdate.txt file
        For i = 1 To TotNumSessions
            For j = 1 To Comp.OssNumHeats(i)
                If Comp.OssHS(i, j) = HeatStatus.Closed Or Comp.OssHS(i, j) = HeatStatus.ClosedSorted Then
                    DumpOssInfo("Update", i, j)
                End If
            Next
        Next

        If CurrentlyDisplayedSession > 0 Then
            ' The heat number is clamped to the unit's heat count. For example, heat 4 becomes
            ' heat 3 if the unit now has three heats.
            If CurrentlyDisplayedHeat > Comp.OssNumHeats(CurrentlyDisplayedSession) Then CurrentlyDisplayedHeat = Comp.OssNumHeats(CurrentlyDisplayedSession)
            LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        Else
            LoadTieBreak(CurrentlyDisplayedTB)
        End If

        ' In test mode the update log is deleted, and any exception is swallowed so that a missing
        ' file does not interrupt the method.
        If tpAutoTest = True Then
            Try
                'Delete the OssUpdate file completely
                System.IO.File.Delete("D:\AutoTestTemp\OSSupdate.txt")
            Catch ex As Exception
            End Try
        End If

        '   THIS IS THE LAST WRITETIEBREAK
        TBnum = 4
        ' The tie-break state is written into the class before the competition file is saved, so
        ' the file includes it.
        WriteTB1TB2ToClass()
        WriteCompFile(sp_CompFileName)

        '//////////////////// 3_ReCalcUnit10_End //////////////////////

    End Sub

End Class
