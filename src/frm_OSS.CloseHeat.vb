' Closes the displayed heat of a competition and decides what is opened, computed or shown next,
' writing the competition file after most state changes. CloseHeat marks the heat closed and
' classifies its session as a regular session, semi-final or final. It then either activates the
' next unopened heat, or, once the whole round is closed, runs FindSessionResults, tie-break setup
' and next-round population before redisplaying through LoadHeat. FindSessionResults fills the
' form-level ranking and seeding arrays by sorting points in descending order, and
' PopulateTPISemiFinalNames5 reads the last session's ranking to fill the first semi-final's draw.
' UpdateCF copies each unit's previous-session score into a heat's cumulative field.
Partial Public Class frm_OSS
    Inherits Form

    ''' <summary>
    ''' Ranked unit IDs per session, indexed by session and rank from 1. FindSessionResults fills
    ''' and sorts a session's row, and PopulateTPISemiFinalNames5 reads the last session's row to
    ''' build the semi-final draw.
    ''' </summary>
    Private SesPreResUnitID(,) As String
    ''' <summary>
    ''' Points paired position by position with SesPreResUnitID. Every swap in the sorts moves both
    ''' arrays together so each unit keeps its own points.
    ''' </summary>
    Private SesPreResPoints(,) As Double
    ''' <summary>
    ''' Seeding list for the session most recently passed to FindSessionResults. It is reallocated
    ''' without Preserve on each call, so an earlier session's list does not survive; filling starts
    ''' at index 1.
    ''' </summary>
    Private SesSeedingUnitID() As String
    Private SesSeedingPoints() As Double
    ''' <summary>
    ''' Tie-break tables read by PopulateTPISemiFinalNames5 at group (1,1): the unit count, the
    ''' processed flag and the unit IDs of that group.
    ''' </summary>
    Private TB_NumTPIinGroups(,) As Integer
    Private TB_Processed(,) As Boolean
    Private TB_UnitID(,,) As String

    Private Sub CloseHeat()
        ' CloseButtonPressed means another heat of the same round is to be prepared.
        ' LastHeatInSessionClosed means the round is finished and results and tie-breaks are due.
        ' ContinueToLoadNewSession means a regular session still has an open heat but none left
        ' unopened, so the display is only reloaded.
        Dim CloseButtonPressed, LastHeatInSessionClosed, ContinueToLoadNewSession As Boolean
        Dim SS, SH, SL As Integer
        ' User input is registered before the status changes. The closed status is then written
        ' straight to the competition file, so the stored state matches before any later step
        ' runs.
        RegistrateUserInput()
        Comp.OssHS(CurrentlyDisplayedSession, CurrentlyDisplayedHeat) = HeatStatus.Closed
        WriteCompFile(sp_CompFileName)
        ' The open/close buttons are reset after the status change so they reflect the heat now
        ' being closed.
        Call ResetOpenCloseButtonStatus(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        CloseButtonPressed = False
        LastHeatInSessionClosed = False
        ContinueToLoadNewSession = False
        If tpAutoTest Then DumpOssInfo("Close", CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        'Check to see if the last heat of this session has been loaded but not closed
        If Comp.isSession(CurrentlyDisplayedSession) Then
            ' In a regular session, a heat counts as finished only when Closed or ClosedSorted;
            ' any other status keeps AllHeatsClosed False.
            Dim AllHeatsClosed As Boolean = True
            Dim NewActiveSessionFound As Boolean = False
            For SH = 1 To Comp.OssNumHeats(CurrentlyDisplayedSession)
                If (Comp.OssHS(CurrentlyDisplayedSession, SH) <> HeatStatus.Closed) And (Comp.OssHS(CurrentlyDisplayedSession, SH) <> HeatStatus.ClosedSorted) Then
                    AllHeatsClosed = False
                End If
            Next SH
            If AllHeatsClosed = False Then ' Not all the heats within this session have been run and closed.
                ' Picks the first NotOpenedYet heat in heat order. Example: heats 1 and 2 closed,
                ' heat 3 Active, heat 4 NotOpenedYet gives SL = 4 and CloseButtonPressed True.
                For SH = 1 To Comp.OssNumHeats(CurrentlyDisplayedSession)
                    If Comp.OssHS(CurrentlyDisplayedSession, SH) = HeatStatus.NotOpenedYet Then
                        NewActiveSessionFound = True
                        LastHeatInSessionClosed = False
                        CloseButtonPressed = True
                        SS = CurrentlyDisplayedSession
                        SL = SH
                        Exit For
                    End If
                Next SH
                ' Example: closing heat 2 while heat 3 is still Active and none is NotOpenedYet
                ' activates nothing new.
                If NewActiveSessionFound = False Then ContinueToLoadNewSession = True 'This is the last unclosed heat in the session. so display it again
            Else ' All heats in this Session have been Closed
                LastHeatInSessionClosed = True
                SS = CurrentlyDisplayedSession + 1
                SL = 1
            End If
        ElseIf Comp.isSemiFinal(CurrentlyDisplayedSession) Then
            Dim AllHeatsClosed As Boolean
            AllHeatsClosed = True
            For SH = 1 To Comp.OssNumHeats(CurrentlyDisplayedSession)
                ' For a semi-final, only NotOpenedYet and Active count as unfinished, so any other
                ' status lets the round count as closed.
                If (Comp.OssHS(CurrentlyDisplayedSession, SH) = HeatStatus.NotOpenedYet) Or (Comp.OssHS(CurrentlyDisplayedSession, SH) = HeatStatus.Active) Then
                    AllHeatsClosed = False
                End If
            Next SH
            If AllHeatsClosed Then
                LastHeatInSessionClosed = True
            Else
                ' Are we running more Semi-Finals both Seeding and Re-directed. Therefore We need to look through and see if there is another Semi-Final to be run next
                CloseButtonPressed = True
            End If
        ElseIf Comp.isFinal(CurrentlyDisplayedSession) Then
            ' For a final, only NotOpenedYet counts as unfinished, so an Active heat elsewhere
            ' does not stop LastHeatInSessionClosed from being set.
            Dim allUnopenedHeatsClosed As Boolean = True
            For SH = 1 To Comp.OssNumHeats(CurrentlyDisplayedSession)
                If Comp.OssHS(CurrentlyDisplayedSession, SH) = HeatStatus.NotOpenedYet Then
                    allUnopenedHeatsClosed = False
                End If
            Next SH
            If allUnopenedHeatsClosed Then
                LastHeatInSessionClosed = True
            Else
                CloseButtonPressed = True
            End If
        Else
            ' For any other session kind, all three flags stay False, so the later Else branch is
            ' followed.
            MsgBox("ERROR")
        End If
        'Code to prepare the next heat
        If CloseButtonPressed Then
            ' When UpdateCF runs, it fills heat SL's cumulative field from the previous session
            ' before that heat is made Active below.
            Call ResetCustomTPIIDs(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
            If (Comp.isSession(CurrentlyDisplayedSession) Or Comp.isSemiFinal(CurrentlyDisplayedSession)) And Comp.hasCF(CurrentlyDisplayedSession) Then
                Call UpdateCF(CurrentlyDisplayedSession, SL)
            End If
            If Comp.isSession(CurrentlyDisplayedSession) Then
                ' Activates the chosen heat and opens its first race.
                Comp.OssHS(CurrentlyDisplayedSession, SL) = HeatStatus.Active
                Comp.OssRS(CurrentlyDisplayedSession, SL, 1) = RaceStatus.Open
                ' In test mode the newly activated heat is loaded directly; otherwise the heat
                ' just closed is redisplayed, with the new heat already Active.
                If Comp.OSSTestMode = True Then
                    SS = CurrentlyDisplayedSession
                    Call LoadHeat(SS, SL)
                Else
                    Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                End If
                ' Written again because the new heat's status changed after the first write.
                WriteCompFile(sp_CompFileName)
                Exit Sub
            ElseIf Comp.isSemiFinal(CurrentlyDisplayedSession) Then
                ' No semi-final or final heat is activated here; the current heat is only
                ' redisplayed.
                Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                Exit Sub
            ElseIf Comp.isFinal(CurrentlyDisplayedSession) Then
                Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                Exit Sub
            End If
        Else
            ' After the last overall session, results are computed and the display refreshed, with
            ' no next round or tie-break setup.
            If Comp.isLastOverallSession(CurrentlyDisplayedSession) And LastHeatInSessionClosed Then
                Call FindSessionResults(CurrentlyDisplayedSession)
                Call EnablePrintButtons(CurrentlyDisplayedSession, CurrentlyDisplayedHeat, False)
                Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                Exit Sub
            End If
            If LastHeatInSessionClosed Then
                ' Rankings are filled here before the seeding, tie-break and name-population steps
                ' below, which work from them.
                Call FindSessionResults(CurrentlyDisplayedSession)
                ' Seeding only runs when a further regular session exists
                ' (CurrentlyDisplayedSession < NumSessions).
                If Comp.DrawMode = "Seeding" And (CurrentlyDisplayedSession < Comp.NumSessions) Then
                    Call PopulateSeedingNextSession(CurrentlyDisplayedSession + 1)
                End If
                Call EnablePrintButtons(CurrentlyDisplayedSession, CurrentlyDisplayedHeat, False)
            End If
            ' Code to Close a Session
            If Comp.isLastSession(CurrentlyDisplayedSession) And LastHeatInSessionClosed Then
                ' Closing the last regular session routes to either semi-final or final setup,
                ' depending on whether semi-finals exist.
                If Comp.NumSemiFinals = 0 Then
                    If Comp.NumFinals = 0 Then
                        ' End of Competition needing to be processed.
                        MsgBox("Internal Error. You should not be here")
                    Else
                        ' No SemiFinals but NumFinals > 0 at start
                        Call CalculateTieBreaks(2, CurrentlyDisplayedSession) 'This checks for TieBreaks and Calculates them if necessary
                        Call PopulateTPIFinalNames5("SessionsEnded") ' When display TB1 TB2 we need to populate SessionResults first
                        ' When a tie-break exists, it is activated with its panel and the method
                        ' returns early, skipping the generic next-heat code. Without one, control
                        ' falls through to the code below.
                        If TB_Exists(2) Then
                            TB_Status(2) = TBStatus.Active  ' Then set TB2 to Active
                            Call BuildTieBreakPanel(2)
                            Call RePositionSessionButtonPanel()
                            Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                            ' Count-back runs after LoadHeat and before WriteTB1TB2ToClass, so the
                            ' stored tie-break data includes its outcome.
                            If Comp.OSSCountBack Then Call ExecuteCountBackTB1TB2(2)
                            Call WriteTB1TB2ToClass()
                            WriteCompFile(sp_CompFileName)
                            Exit Sub
                        End If
                    End If
                Else ' There are SemiFinals 
                    ' With semi-finals, tie-break 1 applies; both the semi-final and the final
                    ' names are populated before it is checked.
                    Call CalculateTieBreaks(1, CurrentlyDisplayedSession) 'This checks for TieBreaks and Calculates them if necessary
                    Call PopulateTPISemiFinalNames5() ' When display TB1 TB2 we need to populate SessionResults first
                    Call PopulateTPIFinalNames5("SessionsEnded")
                    If TB_Exists(1) Then
                        TB_Status(1) = TBStatus.Active  ' Then set TB1 to Active
                        Call BuildTieBreakPanel(1)
                        Call RePositionSessionButtonPanel()
                        Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                        If Comp.OSSCountBack Then Call ExecuteCountBackTB1TB2(1)
                        WriteTB1TB2ToClass()
                        WriteCompFile(sp_CompFileName)
                        Exit Sub
                    End If
                End If
            End If
            ' Code to close a Semi-Final. We do NOT allow Continue Next when Semi-Finals has been run
            If Comp.isSemiFinal(CurrentlyDisplayedSession) And LastHeatInSessionClosed Then
                ' A semi-final with no finals configured only shows a message; otherwise tie-break
                ' 2 is calculated against the final population.
                If Comp.NumFinals = 0 Then
                    MsgBox("Internal Error. You should not be here")
                Else
                    Call CalculateTieBreaks(2, CurrentlyDisplayedSession) 'This checks for TieBreaks and Calculates them if necessary
                    Call PopulateTPIFinalNames5("SemiFinalEnded")
                    If TB_Exists(2) Then
                        TB_Status(2) = TBStatus.Active  ' Then set TB2 to Active
                        Call BuildTieBreakPanel(2)
                        Call RePositionSessionButtonPanel()
                        Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                        If Comp.OSSCountBack Then Call ExecuteCountBackTB1TB2(2)
                        WriteTB1TB2ToClass()
                        WriteCompFile(sp_CompFileName)
                        Exit Sub
                    Else
                        ' The lower final is calculated only when no tie-break 2 is pending and
                        ' LowerFinals is set.
                        If Comp.LowerFinals Then
                            Call CalculateBfinal()
                        End If
                    End If
                End If
            End If
            ' Else continue on with the normal code to load the next heat
            If (Not CloseButtonPressed) AndAlso (Not ContinueToLoadNewSession) Then
                ' Normal path after a closed round. For a regular session or semi-final the next
                ' index is taken, and if that is a regular session its heat 1 is activated with
                ' its cumulative field before the first race opens. A next semi-final or final is
                ' left unopened here.
                Call ResetCustomTPIIDs(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
                If Comp.isSession(CurrentlyDisplayedSession) Or Comp.isSemiFinal(CurrentlyDisplayedSession) Then
                    SS = CurrentlyDisplayedSession + 1
                    If Comp.isSession(SS) Then
                        SL = 1
                        Comp.OssHS(SS, SL) = HeatStatus.Active
                        ' UpdateCF reads session SS - 1, which is the session just closed, so its
                        ' totals become the new heat's cumulative values.
                        If Comp.hasCF(SS) Then Call UpdateCF(SS, SL)
                        Comp.OssRS(SS, SL, 1) = RaceStatus.Open
                        WriteCompFile(sp_CompFileName)
                    ElseIf Comp.isSemiFinal(SS) Then
                    ElseIf Comp.isFinal(SS) Then
                    Else
                        MsgBox("Internal Error")
                    End If
                ElseIf Comp.isFinal(CurrentlyDisplayedSession) Then
                    'Continue
                Else
                    'NOTE Comp.isEF Shouldn't get here. There is no Next Round after the EF
                    MsgBox("ERROR")
                End If
            Else
                ' All other conditions that don't need to be considered
                If Not ContinueToLoadNewSession Then
                    MsgBox("Internal Error: You should not be here")
                End If
            End If
            ' Redisplays the current heat so the screen reflects every status change made above.
            Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        End If
    End Sub

    Private Sub CloseHeat_OLD()
    End Sub

    ''' <summary>
    ''' For each line of heat (S, H), searches all heats of session S - 1 for the same unit ID. It
    ''' takes that session's GT when hasGT is set, otherwise its Total, and stores it as text in
    ''' OssCF. The first match wins. A missing unit shows a message and stores "0". Because session
    ''' S - 1 is indexed, S needs a predecessor session.
    ''' </summary>
    Private Sub UpdateCF(ByVal S As Integer, ByVal H As Integer)
        'NOTE: Finds the Cumulative Final for the Summary Session from the previous Session.
        Dim CFfound As Boolean = False
        Dim CumFin As Double
        For L = 1 To Comp.OssNumLines(S, H)
            Dim UnitID As String = Comp.OssDraw(S, H, L)
            CFfound = False
            For SH = 1 To Comp.OssNumHeats(S - 1)
                For SL = 1 To Comp.OssNumLines(S - 1, SH)
                    If UnitID = Comp.OssDraw(S - 1, SH, SL) Then
                        If Comp.hasGT(S - 1) Then
                            CumFin = Text2Double(Comp.OssGT(S - 1, SH, SL))
                        Else
                            CumFin = Text2Double(Comp.OssTotal(S - 1, SH, SL))
                        End If
                        CFfound = True
                    End If
                    ' The two exits stop both loops at the first match, so a unit listed twice in
                    ' S - 1 takes its first occurrence in heat-then-line order.
                    If CFfound Then Exit For
                Next SL
                If CFfound Then Exit For
            Next SH
            If CFfound Then
                Comp.OssCF(S, H, L) = CStr(CumFin)
            Else
                MsgBox("Error when calculating CF! <" & UnitID & "> is missing from Session " & CStr(S - 1))
                Comp.OssCF(S, H, L) = "0"
            End If
        Next L
        WriteCompFile(sp_CompFileName)
    End Sub
    Private Sub FindSessionResultsOLD2(ByVal S As Integer)
        MsgBox("Do Not Use")
    End Sub
    Private Sub FindSessionResults(ByVal S As Integer)
        ' The loading flag is read once. It suppresses the TBeF message below and is passed to
        ' each count-back call.
        Dim CloseFormIsLoading As Boolean = sp_FormIsLoading(5)
        'NOTE: S is the Summary Session whose Prelim Results we need to find
        Dim Sorted As Boolean = False
        Dim TempPoints As Double
        Dim TempUnit As String
        Dim IDfound As Boolean = False
        ' Sized to all sessions by the largest unit count. Preserve keeps rankings already built
        ' for other sessions.
        ReDim Preserve SesPreResUnitID(Comp.TotNumSessions(), Comp.MaxUsedTPIs())
        ReDim Preserve SesPreResPoints(Comp.TotNumSessions(), Comp.MaxUsedTPIs())
        ' Seeding arrays are rebuilt for session S only, sized to its unit count and filled from
        ' index 1.
        ReDim SesSeedingUnitID(Comp.OssNumTPI(S))
        ReDim SesSeedingPoints(Comp.OssNumTPI(S))
        ' SesPreResCreated records the highest session whose results were produced; it is raised
        ' but never lowered here.
        If Comp.SesPreResCreated < S Then
            Comp.SesPreResCreated = S
        End If
        ' Regular sessions and semi-finals are handled here, except an EF when CFtoFinals is set,
        ' which goes to the final branch below.
        If (Comp.isSession(S) Or Comp.isSemiFinal(S)) And Not (Comp.isEF(S) And Comp.CFtoFinals) Then
            ' 1.0 First we find the Prelim & Seeding results of the Summary Session that come from each of the Sessions included in the Summary
            Dim SesPreHeatNum, SesPreLineNum, SumTPINum, SortSession As Integer
            SumTPINum = 0
            ' Flattens every heat and line into positions 1..N in heat-then-line order, writing
            ' the same unit and points into both the ranking and the seeding arrays.
            For SesPreHeatNum = spFirstHeat To Comp.OssNumHeats(S)
                For SesPreLineNum = spFirstLine To Comp.OssNumLines(S, SesPreHeatNum)
                    SumTPINum += 1
                    SesPreResUnitID(S, SumTPINum) = Comp.OssDraw(S, SesPreHeatNum, SesPreLineNum)
                    SesSeedingUnitID(SumTPINum) = Comp.OssDraw(S, SesPreHeatNum, SesPreLineNum)
                    ' The first session and semi-finals rank on Total; later sessions rank on GT.
                    If Comp.isFirstSession(S) Or Comp.isSemiFinal(S) Then ' Unlike a Final the First Session of an SF does Not have Preliminary and Final Results
                        SesPreResPoints(S, SumTPINum) = Text2Double(Comp.OssTotal(S, SesPreHeatNum, SesPreLineNum))
                        SesSeedingPoints(SumTPINum) = Text2Double(Comp.OssTotal(S, SesPreHeatNum, SesPreLineNum))
                    Else
                        ' NOTE: Only the Late Sessions have Accumulated Preliminary and Final Results but then Comp.isSession() no longer applies. It Applies to only the First Session
                        SesPreResPoints(S, SumTPINum) = Text2Double(Comp.OssGT(S, SesPreHeatNum, SesPreLineNum))
                        SesSeedingPoints(SumTPINum) = Text2Double(Comp.OssGT(S, SesPreHeatNum, SesPreLineNum))
                    End If
                Next SesPreLineNum
            Next SesPreHeatNum
            'NOTE: Sorts The Preliminary Results into descending order
            Sorted = False
            ' Bubble sort into descending points. The strict < leaves equal points in draw order.
            ' Example: 10, 12, 12 becomes 12, 10, 12, then 12, 12, 10; the next pass makes no swap
            ' and ends the loop.
            Do While Sorted = False
                Sorted = True
                ' The pass length comes from OssNumTPI(S), so it relies on that matching the
                ' number of lines flattened above.
                For SortSession = 1 To Comp.OssNumTPI(S) - 1
                    If SesPreResPoints(S, SortSession) < SesPreResPoints(S, SortSession + 1) Then
                        Sorted = False
                        TempPoints = SesPreResPoints(S, SortSession)
                        SesPreResPoints(S, SortSession) = SesPreResPoints(S, SortSession + 1)
                        SesPreResPoints(S, SortSession + 1) = TempPoints
                        Dim TempID2 As String = SesPreResUnitID(S, SortSession)
                        SesPreResUnitID(S, SortSession) = SesPreResUnitID(S, SortSession + 1)
                        SesPreResUnitID(S, SortSession + 1) = TempID2
                    End If
                Next SortSession
            Loop
            'NOTE: Sorts the Seeding List Only
            Sorted = False
            ' The seeding copy is sorted on its own, so the "Seeding" count-back can reorder it
            ' without touching the ranking list.
            Do While Sorted = False
                Sorted = True
                For SortSession = 1 To Comp.OssNumTPI(S) - 1
                    If SesSeedingPoints(SortSession) < SesSeedingPoints(SortSession + 1) Then
                        Sorted = False
                        TempPoints = SesSeedingPoints(SortSession)
                        SesSeedingPoints(SortSession) = SesSeedingPoints(SortSession + 1)
                        SesSeedingPoints(SortSession + 1) = TempPoints
                        Dim TempID2 As String = SesSeedingUnitID(SortSession)
                        SesSeedingUnitID(SortSession) = SesSeedingUnitID(SortSession + 1)
                        SesSeedingUnitID(SortSession + 1) = TempID2
                    End If
                Next SortSession
            Loop
            'NOTE: Need to count back to break a tie at the boundary of the Qualifiers & Non-Qualifiers
            Call ExecuteCountBackSessionSeedingHeat("Session", S, 0, False, CloseFormIsLoading)
            ' Now Need to Create the Seeding List IF the next Session has No Heats Yet 
            If (Comp.isSession(S + 1) Or Comp.CFtoFinals) AndAlso Not Comp.SessionStarted(S + 1) Then
                Call ExecuteCountBackSessionSeedingHeat("Seeding", S, 0, False, CloseFormIsLoading)
            End If
        End If
        ' Final or EF-with-CFtoFinals branch: points are ranked within each heat, then TBeF groups
        ' may override the order inside a heat.
        If Comp.isFinal(S) Or (Comp.isEF(S) And Comp.CFtoFinals) Then
            ' This is a Final or EF which needs Preliminary Results
            Dim PrelimSession As Integer
            ' PrelimSession only supplies the heat and line counts for the loop below; unit IDs
            ' and points are read from session S at the same positions.
            If Comp.isFinal(S) Then
                PrelimSession = Comp.FirstFinal()
            ElseIf (Comp.isEF(S) And Comp.CFtoFinals) Then
                PrelimSession = Comp.NumSessions
            Else
                If tpAutoTest Then MsgBox("Internal error in FindSessionResults2.")
            End If
            'Find the Final Results at the 'Prelim' Placings
            Dim SesPreHeatNum, SesPreLineNum, SumTPINum, SortSession As Integer
            ' TBeF position and group arrays are indexed by the same flattened position as
            ' SesPreResUnitID, so they can be swapped alongside it.
            Dim TBeFPos(SesPreResUnitID.GetUpperBound(1)), TBeFGroup(SesPreResUnitID.GetUpperBound(1)) As Integer

            SumTPINum = 0 ' SumTPINum is the number of Units Found
            For SesPreHeatNum = spFirstHeat To Comp.OssNumHeats(PrelimSession)
                For SesPreLineNum = spFirstLine To Comp.OssNumLines(PrelimSession, SesPreHeatNum)
                    SumTPINum += 1
                    SesPreResUnitID(S, SumTPINum) = Comp.OssDraw(S, SesPreHeatNum, SesPreLineNum)
                    TBeFPos(SumTPINum) = GPC_StrToInt(Comp.TBeFPos(SesPreHeatNum, SesPreLineNum))
                    TBeFGroup(SumTPINum) = GPC_StrToInt(Comp.TBeFGroup(SesPreHeatNum, SesPreLineNum))
                    If Comp.hasGT(S) Then
                        SesPreResPoints(S, SumTPINum) = Text2Double(Comp.OssGT(S, SesPreHeatNum, SesPreLineNum))
                    Else
                        SesPreResPoints(S, SumTPINum) = Text2Double(Comp.OssTotal(S, SesPreHeatNum, SesPreLineNum))
                    End If
                Next SesPreLineNum
            Next SesPreHeatNum
            'Sort the Units into decending order by PrelimResults and then by TBeF Positions
            'Find the start of each group 
            Dim SumStartTPI As Integer = 1
            SumTPINum = 0
            For SesPreHeatNum = spFirstHeat To Comp.OssNumHeats(S)
                'NOTE: Sorts The Preliminary Results in each Heat into descending order first
                Sorted = False
                Do While Sorted = False
                    Sorted = True
                    ' Sorts only within the current heat's block, so units never move between
                    ' heats. With spFirstLine at 1, a 4-line heat after 5 earlier units compares
                    ' positions 6 to 8 with their successors. TBeF values are swapped with the IDs
                    ' so they stay with their units.
                    For SortSession = spFirstLine + SumTPINum To spFirstLine + SumTPINum + (Comp.OssNumLines(S, SesPreHeatNum) - 2)
                        If SesPreResPoints(S, SortSession) < SesPreResPoints(S, SortSession + 1) Then
                            Sorted = False
                            Dim TempPos, TempGroup As Integer
                            TempPos = TBeFPos(SortSession)
                            TempGroup = TBeFGroup(SortSession)
                            TBeFPos(SortSession) = TBeFPos(SortSession + 1)
                            TBeFGroup(SortSession) = TBeFGroup(SortSession + 1)
                            TBeFPos(SortSession + 1) = TempPos
                            TBeFGroup(SortSession + 1) = TempGroup
                            TempUnit = SesPreResUnitID(S, SortSession)
                            SesPreResUnitID(S, SortSession) = SesPreResUnitID(S, SortSession + 1)
                            SesPreResUnitID(S, SortSession + 1) = TempUnit
                            TempPoints = SesPreResPoints(S, SortSession)
                            SesPreResPoints(S, SortSession) = SesPreResPoints(S, SortSession + 1)
                            SesPreResPoints(S, SortSession + 1) = TempPoints
                        End If
                    Next SortSession
                Loop
                SumTPINum += Comp.OssNumLines(S, SesPreHeatNum)
                ' In a double final, the first final of the pair skips TBeF regrouping.
                ' SumStartTPI is advanced here because Continue For skips the increment at the end
                ' of the loop.
                If Comp.hasDoubleFinal() Then
                    If Comp.isFirstDblFinal(S) Then
                        SumStartTPI += Comp.OssNumLines(S, SesPreHeatNum)
                        Continue For
                    End If
                End If
                ' Any session other than an EF reaching this point shows an internal-error
                ' message, but processing continues.
                If Not Comp.isEF(S) Then
                    MsgBox("Internal Error in FindSessionResults2.")
                End If
                If Comp.isEF(S) AndAlso Comp.TBeF(SesPreHeatNum) Then
                    If Not CloseFormIsLoading Then
                        MsgBox("Using TBeF values to Resolve the Final Summaries (S" & S & " H" & SesPreHeatNum & ")", MsgBoxStyle.Information, "Using TBeF values to Resolve the Final Summaries (S" & S & " H" & SesPreHeatNum & ")")
                    End If
                    Dim i, g, StartOfGroup, EndOfGroup As Integer
                    ' Scans the heat's block for runs of consecutive positions sharing one
                    ' positive TBeF group. Each run is reordered by ascending TBeF position while
                    ' the points stay where they are. Example: positions 3, 4, 5 in group 1 with
                    ' TBeF positions 2, 1, 3 end with the unit from position 4 at position 3.
                    For i = SumStartTPI To SumStartTPI + Comp.OssNumLines(S, SesPreHeatNum) - 1
                        If TBeFGroup(i) > 0 Then
                            g = TBeFGroup(i)
                            StartOfGroup = i
                            ' Advances i past the group without leaving the heat's block. It then
                            ' steps back one place so the For loop's own increment lands on the
                            ' first position after the group.
                            Do While (i <= SumStartTPI + Comp.OssNumLines(S, SesPreHeatNum) - 1) AndAlso (g = TBeFGroup(i))
                                i += 1
                            Loop
                            i -= 1  'i is 1 unit beyond the group now
                            EndOfGroup = i
                            Sorted = False
                            Do While Sorted = False
                                Sorted = True
                                For SortSession = StartOfGroup To EndOfGroup - 1
                                    If TBeFPos(SortSession) > TBeFPos(SortSession + 1) Then
                                        Sorted = False
                                        Dim TempPos, TempGroup As Integer
                                        TempPos = TBeFPos(SortSession)
                                        TempGroup = TBeFGroup(SortSession)
                                        TBeFPos(SortSession) = TBeFPos(SortSession + 1)
                                        TBeFGroup(SortSession) = TBeFGroup(SortSession + 1)
                                        TBeFPos(SortSession + 1) = TempPos
                                        TBeFGroup(SortSession + 1) = TempGroup
                                        TempUnit = SesPreResUnitID(S, SortSession)
                                        SesPreResUnitID(S, SortSession) = SesPreResUnitID(S, SortSession + 1)
                                        SesPreResUnitID(S, SortSession + 1) = TempUnit
                                    End If
                                Next SortSession
                            Loop
                        End If
                    Next i
                End If
                ' Moves the block start to the next heat's first flattened position.
                SumStartTPI += Comp.OssNumLines(S, SesPreHeatNum)
            Next SesPreHeatNum
        End If
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub PopulateTPISemiFinalNames_OLD()
    End Sub
    Private Sub PopulateTPISemiFinalNames5()
        Dim ListOfUnsortedTPIsCreated As Boolean = False
        Dim t, SesH, SesL, e As Integer
        t = 0
        ' Once semi-finals have started, the draw is never overwritten; the message appears only
        ' in test mode.
        If Comp.SemiFinalsStarted() Then
            If tpAutoTest = True Then MsgBox("Error in PopulateTPISemiFinalNames. Semi-Finals has started. Can not be populated.")
        Else
            ' t is the largest line count among the first semi-final's heats, and it bounds the
            ' row-by-row walks below.
            For h = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())
                If t < Comp.OssNumLines(Comp.FirstSemiFinal(), h) Then t = Comp.OssNumLines(Comp.FirstSemiFinal(), h)
            Next h
            ' Seeding deals the qualifiers out in their ranking; by draw (rbtn_SFDraw) in an order drawn by lot.
            Dim Lot As New List(Of Integer)
            ' Builds the ranks 1..N, where N is the total number of lines across the first
            ' semi-final's heats. Each Range continues from the current count.
            For h = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal()) : Lot.AddRange(Enumerable.Range(Lot.Count + 1, Comp.OssNumLines(Comp.FirstSemiFinal(), h))) : Next h
            If Comp.SFPopMethod = SFPopulationMethod.Draw Then
                ' The lot is drawn once. A refill reads it back from the draw: each line keeps the rank of the
                ' qualifier it holds, and a line without one (the tie-break's "uTB") takes a rank not yet held.
                Dim Ranks As List(Of String) = Lot.Select(Function(r) SesPreResUnitID(Comp.LastSession(), r)).ToList()
                Dim Drawn As New List(Of Integer)
                For SesL = 1 To t
                    For SesH = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())
                        If SesL <= Comp.OssNumLines(Comp.FirstSemiFinal(), SesH) Then Drawn.Add(Ranks.IndexOf(Comp.OssDraw(Comp.FirstSemiFinal(), SesH, SesL)) + 1)
                    Next SesH
                Next SesL
                ' If an earlier draw holds any ranked unit with a non-empty ID, each line keeps
                ' its rank and unranked lines take the free ranks in ascending order. Example:
                ' Drawn 3, 0, 1, 0 leaves Free 2, 4, so Lot becomes 3, 2, 1, 4.
                If Drawn.Any(Function(r) r > 0 AndAlso Ranks(r - 1) <> "") Then
                    Dim Free As New Queue(Of Integer)(Lot.Except(Drawn))
                    Lot = Drawn.Select(Function(r) If(r > 0, r, Free.Dequeue())).ToList()
                Else
                    ' Otherwise the ranks are shuffled by a random key, with Randomize seeding the
                    ' generator from the system timer.
                    Randomize()
                    Lot = Lot.OrderBy(Function(x) Rnd()).ToList()
                End If
            End If
            e = 0
            For SesL = 1 To t
                For SesH = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())
                    If SesL <= Comp.OssNumLines(Comp.FirstSemiFinal(), SesH) Then
                        e += 1
                        Comp.OssDraw(Comp.FirstSemiFinal(), SesH, SesL) = SesPreResUnitID(Comp.LastSession(), Lot(e - 1))
                    End If
                Next SesH
            Next SesL
            ' Units of tie-break group (1,1) are replaced by the "uTB" placeholder while that
            ' group is not yet processed.
            If TB_Exists(1) Then
                For SesH = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())
                    For SesL = 1 To Comp.OssNumLines(Comp.FirstSemiFinal(), SesH)
                        For q = 1 To TB_NumTPIinGroups(1, 1)
                            If Comp.OssDraw(Comp.FirstSemiFinal(), SesH, SesL) = TB_UnitID(1, 1, q) Then
                                If TB_Processed(1, 1) = False Then
                                    Comp.OssDraw(Comp.FirstSemiFinal(), SesH, SesL) = "uTB"
                                End If
                            End If
                        Next q
                    Next SesL
                Next SesH
            End If
            If ListOfUnsortedTPIsCreated = True AndAlso TB_Exists(1) Then
                For SesH = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal())
                    For SesL = 1 To Comp.OssNumLines(Comp.FirstSemiFinal(), SesH)
                        Comp.OssDraw(Comp.FirstSemiFinal(), SesH, SesL) = ""
                    Next SesL
                Next SesH
            End If
            ' The live stream is updated and the file written only after the draw is complete.
            Call UploadLiveStream1()
            WriteCompFile(sp_CompFileName)
            If Not tpAutoTest Then
                Dim PMsgArray() As String
                ReDim PMsgArray(4)
                PMsgArray(0) = "Please Note: Semi-Finals must be opened manually."
                PMsgArray(1) = "From this version of GamesPro, Semi-Finals can be run simultaneously."
                PMsgArray(2) = "That is more than one Semi-Final can be open at any time."
                PMsgArray(3) = "As a consequence of this the Semi-Finals must be opened manually in the sequence and number you intend to run them."
                PMsgArray(4) = "Use the button labelled 'Open this Semi-Final' to open a Semi-Final."
                ' Dispose follows ShowDialog because a form shown modally is not disposed when it
                ' closes.
                Dim PMsg As New frm_GenMsg(PMsgArray)
                PMsg.ShowDialog()
                PMsg.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each of these stubs shows a message only in test mode, then the End statement terminates the
    ''' whole application.
    ''' </summary>
    Private Sub PopulateTPIFinalNames()
        If tpAutoTest Then MsgBox("Do Not Use PopulateTPIFinalNames")
        End
    End Sub

    Private Sub PopulateTPIFinalNames2(ByVal cH As Integer)
        If tpAutoTest Then MsgBox("Do Not Use PopulateTPIFinalNames2")
        End
    End Sub

    Private Sub PopulateTPIFinalNames3(ByVal xPanel As Integer)
        If tpAutoTest Then MsgBox("Do Not Use PopulateTPIFinalNames3")
        End
    End Sub
    Private Sub PopulateTPIFinalNames4(ByVal xPanel As Integer, ByVal TBG As Integer)
        If tpAutoTest Then MsgBox("Do Not Use PopulateTPIFinalNames4")
        End
    End Sub
End Class
