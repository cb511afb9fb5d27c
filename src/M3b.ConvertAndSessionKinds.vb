' Converts a competition stored in the older CC(1) structure into the shared members of Comp, and
' works out how session numbers split into ordinary sessions, an optional semifinal and up to two
' finals. ConvertToNewClass first resets all state through ClearComp460x, then copies one section
' per form, each only when the matching sp_FormIsSaved flag is set; counts are always copied
' before the loops they bound. The session helpers derive everything from three counts: sessions
' run 1 to NumSessions, then at most one semifinal, then zero, one or two finals. Many loops in
' the conversion use LastFinal as their upper bound. The is/has predicates build on these
' positions to decide which sessions carry CF and GT values, and with tpAutoTest on several of
' them report an out-of-range session index in a message box.
Partial Public Module M3b

    Partial Public NotInheritable Class Comp
        ''' <summary>
        ''' Must start from cleared state, because every section below only writes entries that
        ''' CC(1) supplies and never removes earlier ones.
        ''' </summary>
        Public Shared Sub ConvertToNewClass()
            'Code compatibility with old class structure for existing Comp460 Versions (before 460x)

            ClearComp460x()

            'Form3_Basics
            FormIsSaved(1) = sp_FormIsSaved(1)
            ' The saved flag for each form is copied first and gates the rest of that form's data,
            ' so an unsaved form leaves its members as ClearComp460x left them.
            If FormIsSaved(1) Then
                FormHasMandentoryData(1, 1) = sp_FormHasMandentoryData(1, 1)
                ID = CC(1).CompID
                Name = CC(1).CompName
                Location = CC(1).CompPlace
                Duration = CC(1).CompDate
                OneDayComp = CC(1).OneDayComp
                StartDate = CC(1).CompStartDate
                EndDate = CC(1).CompEndDate
                ' Type is read later by the Select Case in the Teams block, so this section must
                ' run before that one.
                Type = CC(1).CompType
                ' The three counts set here feed LastFinal, which bounds most loops in the later
                ' sections.
                NumSessions = CC(1).NumSessions
                NumSemiFinals = CC(1).NumSemiFinals
                NumFinals = CC(1).NumFinals
                UseMultiLguPrints = CC(1).UseMultiLguPrints
                UpperLeftLogo = CC(1).UpperLeftLogo
                UpperRightLogo = CC(1).UpperRightLogo
            End If

            'Form3_Races
            FormIsSaved(2) = sp_FormIsSaved(2)
            If FormIsSaved(2) Then
                FormHasMandentoryData(1, 2) = sp_FormHasMandentoryData(1, 2)
                SpecifyRacesIndividualy = CC(1).SpecifyRacesIndividualy
                MaxNumRaces = CC(1).MaxNumRaces
                RaceType = CC(1).RaceType
                ' NumRaces for every session is filled in a loop of its own before the next loops
                ' use it as their inner bound.
                For s = 1 To LastFinal()
                    NumRaces(s) = CC(1).NumRaces(s)
                Next s
                For s = 1 To LastFinal()
                    For r = 1 To NumRaces(s)
                        RaceName(s, r) = CC(1).Races(s, r)
                    Next r
                Next s

                For s = 1 To LastFinal()
                    For r = 1 To NumRaces(s)
                        AfinalOnly(s, r) = CC(1).AfinalOnly(s, r)
                    Next r
                Next s

                NumTBRaces = CC(1).NumTBRaces
                ' Tie-break races use their own count, which is independent of the session
                ' structure.
                For r = 1 To NumTBRaces
                    TB_Race(r) = CC(1).TB_Race(r)
                Next r
                UseSwapRacesInEvenHeats = CC(1).UseSwapRacesInEvenHeats
                For s = 1 To LastFinal()
                    SwapRacesInThisSession(s) = CC(1).SwapRacesInThisSession(s)
                Next s
            End If

            'Form3_Teams
            FormIsSaved(3) = sp_FormIsSaved(3)
            If FormIsSaved(3) Then
                FormHasMandentoryData(1, 3) = sp_FormHasMandentoryData(1, 3)
                UseNationalFlags = CC(1).UseNationalFlags
                ' Each old unit gets a new ID from NextFreeUnitID, which is registered before any
                ' data is stored under it; a Type other than the three handled cases still
                ' registers the ID but copies nothing else.
                Dim UniqueUnitID As String = Nothing
                For uc = 1 To CC(1).NumTPI
                    UniqueUnitID = NextFreeUnitID()
                    AddNewUniqueUnitID(UniqueUnitID)
                    Select Case Type
                        Case "Ind"
                            ' An individual unit's display name is the rider's own name, and all
                            ' per-rider data goes into rider slot 1.
                            UnitName(UniqueUnitID) = CC(1).IndRider(uc)
                            RidingColor(UniqueUnitID) = CC(1).IndColour(uc)
                            RiderAge(UniqueUnitID, 1) = CC(1).IndAge(uc)
                            PonyName(UniqueUnitID, 1) = CC(1).IndPony(uc)
                            RiderPhone(UniqueUnitID, 1) = CC(1).IndPhone(uc)
                            RiderEmail(UniqueUnitID, 1) = CC(1).IndEmail(uc)
                            GuardianName(UniqueUnitID, 1) = CC(1).IndGuardianName(uc)
                            GuardianPhone(UniqueUnitID, 1) = CC(1).IndGuardianPhone(uc)
                            GuardianEmail(UniqueUnitID, 1) = CC(1).IndGuardianEmail(uc)
                            AddInfo(UniqueUnitID) = CC(1).IndAddInfo(uc)
                        Case "Pair"
                            UnitName(UniqueUnitID) = CC(1).PairName(uc)
                            RidingColor(UniqueUnitID) = CC(1).PairColour(uc)
                            ' A pair always has exactly two rider slots, copied one to one.
                            For r = 1 To 2
                                RiderName(UniqueUnitID, r) = CC(1).PairRider(uc, r)
                                RiderAge(UniqueUnitID, r) = CC(1).PairAge(uc, r)
                                PonyName(UniqueUnitID, r) = CC(1).PairPony(uc, r)
                                RiderPhone(UniqueUnitID, r) = CC(1).PairPhone(uc, r)
                                RiderEmail(UniqueUnitID, r) = CC(1).PairEmail(uc, r)
                                GuardianName(UniqueUnitID, r) = CC(1).PairGuardianName(uc, r)
                                GuardianPhone(UniqueUnitID, r) = CC(1).PairGuardianPhone(uc, r)
                                GuardianEmail(UniqueUnitID, r) = CC(1).PairGuardianEmail(uc, r)
                            Next r
                            AddInfo(UniqueUnitID) = CC(1).PairAddInfo(uc)
                        Case "Team"
                            UnitName(UniqueUnitID) = CC(1).TeamName(uc)
                            RidingColor(UniqueUnitID) = CC(1).TeamColour(uc)
                            ' In the old team layout slot 1 holds the trainer, so it goes to the
                            ' Trainer members instead of a rider slot.
                            TrainerName(UniqueUnitID) = CC(1).TeamRider(uc, 1)
                            TrainerAge(UniqueUnitID) = CC(1).TeamAge(uc, 1)
                            TrainerPhone(UniqueUnitID) = CC(1).TeamPhone(uc, 1)
                            TrainerEmail(UniqueUnitID) = CC(1).TeamEmail(uc, 1)
                            ' Old slots 2 to 6 move down by one to rider slots 1 to 5; for example
                            ' TeamRider(uc, 3) becomes RiderName(id, 2).
                            For r = 2 To 6
                                RiderName(UniqueUnitID, r - 1) = CC(1).TeamRider(uc, r)
                                RiderAge(UniqueUnitID, r - 1) = CC(1).TeamAge(uc, r)
                                PonyName(UniqueUnitID, r - 1) = CC(1).TeamPony(uc, r)
                                RiderPhone(UniqueUnitID, r - 1) = CC(1).TeamPhone(uc, r)
                                RiderEmail(UniqueUnitID, r - 1) = CC(1).TeamEmail(uc, r)
                                GuardianName(UniqueUnitID, r - 1) = CC(1).TeamGuardianName(uc, r)
                                GuardianPhone(UniqueUnitID, r - 1) = CC(1).TeamGuardianPhone(uc, r)
                                GuardianEmail(UniqueUnitID, r - 1) = CC(1).TeamGuardianEmail(uc, r)
                            Next
                            AddInfo(UniqueUnitID) = CC(1).TeamAddInfo(uc)
                    End Select
                Next uc
            End If

            'Form3_Heats
            FormIsSaved(4) = sp_FormIsSaved(4)
            If FormIsSaved(4) Then
                FormHasMandentoryData(1, 4) = sp_FormHasMandentoryData(1, 4)
                For s = 1 To LastFinal()
                    ' Heat counts are set per session before the inner loop reads NumHeats(s) as
                    ' its bound, and line counts are set the same way before the draw loop below.
                    NumHeats(s) = CC(1).NumHeats(s)
                    For h = 1 To NumHeats(s)
                        NumLines(s, h) = CC(1).NumLines(s, h)
                    Next
                Next
                MaxNumLines = CC(1).MaxNumLines
                DrawMode = CC(1).DrawMode
                IMGADrawPartsDone = CC(1).IMGADrawPartsDone
                For s = 1 To LastFinal()
                    For h = 1 To NumHeats(s)
                        For ln = 1 To NumLines(s, h)
                            ' DrawMode is copied just above, so this test uses the converted mode;
                            ' draw numbers are only carried over for the IMGADraw mode.
                            If DrawMode = "IMGADraw" Then DrawNumber(s, h, ln) = CC(1).DrawNumber(s, h, ln)
                            ' The old draw stored unit names; each name is turned into an ID with
                            ' UnitIdFromUnitName. This runs after the Teams block has created the
                            ' units.
                            Draw(s, h, ln) = UnitIdFromUnitName(CC(1).DrawName(s, h, ln))
                        Next
                    Next
                Next
                ' These two settings always cover exactly three entries, whatever the session
                ' count is.
                For s = 1 To 3
                    ArenaPartyType(s) = CC(1).ArenaPartyType(s)
                    AssistantRefereesType(s) = CC(1).AssistantRefereesType(s)
                Next
            End If

            'Form3_OSS
            FormIsSaved(5) = sp_FormIsSaved(5)
            If FormIsSaved(5) Then
                FormHasMandentoryData(1, 5) = sp_FormHasMandentoryData(1, 5)
                OssStatus = CC(1).OssStatus
                ' OssNumHeats must be filled for all sessions first, because every later OSS loop
                ' uses it as a bound.
                For s = 1 To LastFinal()
                    OssNumHeats(s) = CC(1).OssNumHeats(s)
                    OsxAdvancedRacesMode(s) = CC(1).OsxAdvancedRacesMode(s)
                Next
                For s = 1 To LastFinal()
                    ' Per-heat race and line counts are copied here and then used as bounds for
                    ' the race, line and race-by-line arrays below.
                    For h = 1 To OssNumHeats(s)
                        OsxNumRaces(s, h) = CC(1).OsxNumRaces(s, h)
                        OssNumLines(s, h) = CC(1).OssNumLines(s, h)
                        OssHS(s, h) = CC(1).OssHS(s, h)
                        OssUsePP(s, h) = CC(1).OssUsePP(s, h)
                    Next
                Next
                For s = 1 To LastFinal()
                    ' OssRaces is indexed by session and a value that runs up to the heat count of
                    ' that session.
                    For ra = 1 To OssNumHeats(s)
                        OssRaces(s, ra) = CC(1).OssRaces(s, ra)
                    Next
                Next
                For s = 1 To LastFinal()
                    For h = 1 To OssNumHeats(s)
                        For rc = 1 To OsxNumRaces(s, h)
                            OsxRaces(s, h, rc) = CC(1).OsxRaces(s, h, rc)
                            OssRS(s, h, rc) = CC(1).OssRS(s, h, rc)
                        Next
                    Next
                Next
                For s = 1 To LastFinal()
                    For h = 1 To OssNumHeats(s)
                        For ln = 1 To OssNumLines(s, h)
                            ' Result draws also hold names in the old data and are mapped to unit
                            ' IDs, in the same way as the heat draw.
                            OssDraw(s, h, ln) = UnitIdFromUnitName(CC(1).OssDraw(s, h, ln))
                            OssPP(s, h, ln) = CC(1).OssPP(s, h, ln)
                            OssTRRE(s, h, ln) = CC(1).OssTRRE(s, h, ln)
                            OssTotal(s, h, ln) = CC(1).OssTotal(s, h, ln)
                            OssCF(s, h, ln) = CC(1).OssCF(s, h, ln)
                            OssGT(s, h, ln) = CC(1).OssGT(s, h, ln)
                            OssPos(s, h, ln) = CC(1).OssPos(s, h, ln)
                        Next
                    Next
                Next
                For s = 1 To LastFinal()
                    For h = 1 To OssNumHeats(s)
                        For ra = 1 To OsxNumRaces(s, h)
                            For ln = 1 To OssNumLines(s, h)
                                ' The four nested bounds come from OssNumHeats, OsxNumRaces and
                                ' OssNumLines, all copied earlier in this block.
                                OssRRE(s, h, ra, ln) = CC(1).OssRRE(s, h, ra, ln)
                                OssRRS(s, h, ra, ln) = CC(1).OssRRS(s, h, ra, ln)
                            Next
                        Next
                    Next
                Next

                For tc = 1 To TotNumTPIs()
                    OssTPIName(tc) = CC(1).OssTPIName(tc)
                    For n = 1 To NumRidersInUnit()
                    Next
                Next

                ' The first tie-break block: the group count is copied first, then the per-group
                ' sizes, and those sizes bound the position and member loops.
                TB1_Exists = CC(1).TB1_Exists
                TB1_Status = CC(1).TB1_Status
                TB1_NumGroups = CC(1).TB1_NumGroups
                For g = 1 To TB1_NumGroups
                    TB1_NumTPIinGroups(g) = CC(1).TB1_NumTPIinGroups(g)
                    TB1_GroupDescription(g) = CC(1).TB1_GroupDescription(g)
                    TB1_StartLowestFinal(g) = CC(1).TB1_StartLowestFinal(g)
                    TB1_Processed(g) = CC(1).TB1_Processed(g)
                Next
                For g = 1 To TB1_NumGroups
                    For ln = 1 To TB1_NumTPIinGroups(g)
                        TB1_Pos(g, ln) = CC(1).TB1_Pos(g, ln)
                        ' Group members are stored by name in the old data and become unit IDs
                        ' here.
                        TB1_UnitID(g, ln) = UnitIdFromUnitName(CC(1).TB1_Name(g, ln))
                    Next
                Next

                ' The second tie-break block follows the same count-then-contents order as the
                ' first.
                TB2_Exists = CC(1).TB2_Exists
                TB2_Status = CC(1).TB2_Status
                TB2_NumGroups = CC(1).TB2_NumGroups
                For g = 1 To TB2_NumGroups
                    TB2_NumTPIinGroups(g) = CC(1).TB2_NumTPIinGroups(g)
                    TB2_GroupDescription(g) = CC(1).TB2_GroupDescription(g)
                    TB2_StartLowestFinal(g) = CC(1).TB2_StartLowestFinal(g)
                    TB2_Processed(g) = CC(1).TB2_Processed(g)
                Next
                For g = 1 To TB2_NumGroups
                    For ln = 1 To TB2_NumTPIinGroups(g)
                        TB2_Pos(g, ln) = CC(1).TB2_Pos(g, ln)
                        TB2_UnitID(g, ln) = UnitIdFromUnitName(CC(1).TB2_Name(g, ln))
                    Next
                Next

                ' Heat and line counts both come from the OSS block copied above.
                For h = 1 To OssNumHeats(LastFinal())
                    ' Only the last session's heats are used; for example, with NumSessions 3 and
                    ' one final, LastFinal is 4 and OssNumHeats(4) bounds this loop.
                    TBeF(h) = CC(1).TBeF(h)
                    For ln = 1 To OssNumLines(LastFinal(), h)
                        TBeFPos(h, ln) = CC(1).TBeFPos(h, ln)
                        TBeFGroup(h, ln) = CC(1).TBeFGroup(h, ln)
                    Next
                Next

                ' Scalar OSS settings with no dependence on counts are copied last in this block.
                SesPreResCreated = CC(1).SesPreResCreated
                OSSTestMode = CC(1).OSSTestMode
                OSSAutoUploadMode = CC(1).OSSAutoUploadMode
                AssistLiveStream = CC(1).AssistLiveStream
                SFPopMethod = CC(1).SFPopMethod
                OSSCountBack = CC(1).OSSCountBack
                CFtoFinals = CC(1).CFtoFinals
                PosMode = CC(1).PosMode
                TotalsOnly = CC(1).TotalsOnly
                LowerFinals = CC(1).LowerFinals
                NumUpperFinals = CC(1).NumUpperFinals
                NumLowerFinals = CC(1).NumLowerFinals
                B_FinalNum = CC(1).B_FinalNum

                'GetMaxNumLines
                Dim k As Integer = 0
                For s = 1 To LastFinal()
                    For h = 1 To OssNumHeats(s)
                        If k < OssNumLines(s, h) Then k = OssNumLines(s, h)
                    Next h
                Next s
            End If

            ' From here on, values are copied whether or not any form was saved.
            OSSTPIIDType = CC(1).OSSTPIIDType
            ' MaxNumLines is set in the Heats block, so it bounds how many hat colour and custom
            ' ID entries are taken over.
            For s = 1 To MaxNumLines
                OSSTPIHatColName(s) = CC(1).OSSTPIHatColName(s)
                OSSTPIHatColShortCode(s) = CC(1).OSSTPIHatColShortCode(s)
                OSSTPIHatColor(s) = CC(1).OSSTPIHatColor(s)
                OSSTPICustomID(s) = CC(1).OSSTPICustomID(s)
            Next

            ' Index 0 of the old per-heat arrays holds the default start settings, while entries
            ' from 1 up are per session and heat.
            DefaultStartWeekday = CC(1).DefaultStartWeekday(0)
            DefaultStartTime = CC(1).DefaultStartTime(0)
            DefaultArena = CC(1).DefaultArena(0)
            For s = 1 To LastFinal()
                ' Heat schedules reuse NumHeats from the Heats block as their inner bound.
                For h = 1 To NumHeats(s)
                    HeatStartWeekday(s, h) = CC(1).HeatStartWeekday(s, h)
                    HeatStartTime(s, h) = CC(1).HeatStartTime(s, h)
                    HeatArena(s, h) = CC(1).HeatArena(s, h)
                Next
            Next

            ' The override count is copied even when no override entries follow.
            NumRaceNameOverrides = CC(1).NumRaceNameOverrides
            For n = 1 To NumRaceNameOverrides
            Next
        End Sub

        ''' <summary>
        ''' Empties the two form flag collections and then every form's data, so that
        ''' ConvertToNewClass and any later loader start from a blank competition.
        ''' </summary>
        Public Shared Sub ClearComp460x()
            _formIsSaved.Clear()
            _formHasMandentoryData.Clear()
            ClearComp460_Form1()
            ClearComp460_Form2()
            ClearComp460_Form3()
            ClearComp460_Form4()
            ClearComp460_Form5()
            ClearComp460_Form6()
            ClearComp460_Form7()
            ClearComp460_Form8()
        End Sub

        ''' <summary>
        ''' Applies fixed panel and feature settings; the trainer panel is switched on only for Team
        ''' competitions, which matches the conversion storing a trainer only for teams.
        ''' </summary>
        Public Shared Sub AdditionalConfiguration_460()
            'Layout
            Layout3 = LayoutForm3.Default

            'UseF3TrainerPanel
            If Type = "Team" Then
                UseF3TrainerPanel = True
            Else
                UseF3TrainerPanel = False
            End If

            'UseF3ParentPanel
            UseF3ParentPanel = True

            'UseGroom
            UseGroom = False

            'UseArenaParty
            UseArenaParty = False

            'UseAssRef
            UseAssRef = False

            'UseAddInfo
            UseAddInfo = True

            'UseNationalFlags
            UseNationalFlags = False
        End Sub

        Public Shared Sub AdditionalConfiguration_461()

        End Sub

        '================================================================================
        'Function "Sessions - SemiFinals - Finals" (v 4.6z)
        '================================================================================
        'application of "1-sessions-2-semifinals-3-finals"
        '   sessions            1-4    (FirstSession - 1, LastSession - NumSessions)
        '   semifinals          0-1    (FirstSemiFinal - NumSession + 1, LastSemiFinal - NumSession + NumSemiFinal)
        '   finals              0-1-2  (FirstFinal - NumSession + NumSemiFinal + 1, LastFinal - NumSession + NumSemiFinal + NumFinal)
        '
        'Examples:
        '   one dressage session    NumSessions = 1   NumSemiFinals = 0   NumFinals = 0
        '   eventing session        NumSessions = 4   NumSemiFinals = 0   NumFinals = 0
        '   qualifier and final     NumSessions = 1   NumSemiFinals = 0   NumFinals = 1
        '   3 phases + championship NumSessions = 3   NumSemiFinals = 0   NumFinals = 1


        'Function TotNumSessions - 04/11/2015 - 4.6z
        Public Shared Function TotNumSessions() As Integer
            ' Total count of all sessions; for example, 3 sessions, no semifinal and 1 final gives
            ' 4, and the final is session 4.
            Return _numSessions + _numSemiFinals + _numFinals
        End Function

        'Function FirstSession - 01/09/2015 - 4.6y
        Public Shared Function FirstSession() As Integer
            ' Sessions always start at 1 when the count is within 1 to 4; any other count only
            ' produces a message box.
            If _numSessions >= 1 And _numSessions <= 4 Then
                Return 1
            Else
                MsgBox("Invalid number of Sessions <" & _numSessions & "> when calculating FirstSession!")
            End If
        End Function

        'Function LastSession - 01/09/2015 - 4.6y
        Public Shared Function LastSession() As Integer
            If _numSessions >= 1 And _numSessions <= 4 Then
                Return _numSessions
            Else
                MsgBox("Invalid number of Sessions <" & _numSessions & "> when calculating LastSession!")
            End If
        End Function

        'Function FirstSemiFinal - 01/09/2015 - 4.6y
        Public Shared Function FirstSemiFinal() As Integer
            ' With no semifinal this returns 9 while LastSemiFinal returns NumSessions; for
            ' example, 4 sessions give a range of 9 to 4, so a For loop from FirstSemiFinal to
            ' LastSemiFinal runs zero times.
            If _numSemiFinals = 0 Then
                Return 9
            ElseIf _numSemiFinals = 1 Then
                Return _numSessions + 1
            Else
                MsgBox("Invalid number of SemiFinals <" & _numSemiFinals & "> when calculating FirstSemiFinal!")
            End If
        End Function

        'Function LastSemiFinal - 01/09/2015 - 4.6y
        Public Shared Function LastSemiFinal() As Integer
            ' Both valid branches give the same sum, so with no semifinal the value equals
            ' LastSession.
            If _numSemiFinals = 0 Then
                Return _numSessions + _numSemiFinals
            ElseIf _numSemiFinals = 1 Then
                Return _numSessions + _numSemiFinals
            Else
                MsgBox("Invalid number of SemiFinals <" & _numSemiFinals & "> when calculating LastSemiFinal!")
            End If
        End Function

        'Function FirstFinal - 01/09/2015 - 4.6y
        Public Shared Function FirstFinal() As Integer
            ' With no finals FirstFinal is 9 while LastFinal equals the last session or semifinal;
            ' for example, 4 sessions and 1 semifinal give 9 to 5, which is an empty range.
            If _numFinals = 0 Then
                Return 9
            ElseIf _numFinals = 1 Then
                ' One and two finals share the same start; for example, 1 session and 0 semifinals
                ' give FirstFinal 2, and LastFinal becomes 2 or 3.
                Return _numSessions + _numSemiFinals + 1
            ElseIf _numFinals = 2 Then
                Return _numSessions + _numSemiFinals + 1
            Else
                MsgBox("Invalid number of Finals <" & _numFinals & "> when calculating FirstFinal!")
            End If
        End Function

        'Function LastFinal - 01/09/2015 - 4.6y
        Public Shared Function LastFinal() As Integer
            ' All valid branches return the plain total, so LastFinal equals TotNumSessions
            ' whenever the final count is 0, 1 or 2.
            If _numFinals = 0 Then
                Return _numSessions + _numSemiFinals + _numFinals
            ElseIf _numFinals = 1 Then
                Return _numSessions + _numSemiFinals + _numFinals
            ElseIf _numFinals = 2 Then
                Return _numSessions + _numSemiFinals + _numFinals
            Else
                MsgBox("Invalid number of Finals <" & _numFinals & "> when calculating LastFinal!")
            End If
        End Function

        'Function hasSemiFinal - 25/05/2015 - 4.6z
        Public Shared Function hasSemiFinal() As Boolean
            If NumSemiFinals = 1 Then Return True Else Return False
        End Function

        'Function hasFinal - 01/09/2015 - 4.6y
        Public Shared Function hasFinal() As Boolean
            If NumFinals > 0 Then Return True Else Return False
        End Function

        'Function hasDoubleFinal - 04/07/2015 - 4.6z
        Public Shared Function hasDoubleFinal() As Boolean
            ' True only for two finals; for example, 2 sessions, 0 semifinals and 2 finals give 3
            ' < 4. With no finals the comparison is 9 against at most 5, so it stays False.
            If FirstFinal() < LastFinal() Then Return True Else Return False
        End Function

        'Function isSession - 28/03/2015 - 4.6z
        Public Shared Function isSession(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in isSession! s = " & s)
            End If
            ' With tpAutoTest off, no range check is made, so an index of 0 or below still counts
            ' as a session.
            If s <= NumSessions Then Return True Else Return False
        End Function

        'Function isFirstSession - 28/03/2015 - 4.6x
        Public Shared Function isFirstSession(ByVal s As Integer) As Boolean
            If s = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        'Function isLastSession - 28/03/2015 - 4.6z
        Public Shared Function isLastSession(ByVal s As Integer) As Boolean
            If s = LastSession() Then
                Return True
            Else
                Return False
            End If
        End Function

        'Function isSemiFinal - 28/03/2015 - 4.6x
        Public Shared Function isSemiFinal(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in isSemiFinal! s = " & s)
            End If
            If NumSemiFinals = 1 Then
                ' Only one semifinal is possible, so it must be the session right after the last
                ' ordinary session.
                If s = FirstSemiFinal() Then Return True Else Return False
            Else
                Return False
            End If
        End Function

        'Function isFinal - 28/03/2015 - 4.6x
        Public Shared Function isFinal(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in isFinal! s = " & s)
            End If
            If NumFinals > 0 Then
                ' Matches either final; with one final FirstFinal and LastFinal are the same
                ' session.
                If s = FirstFinal() Or s = LastFinal() Then Return True Else Return False
            Else
                Return False
            End If
        End Function

        'Function isFirstDblFinal - 09/07/2015 - 4.6z
        Public Shared Function isFirstDblFinal(ByVal s As Integer) As Boolean
            If hasDoubleFinal() = True Then
                ' Picks the earlier of two finals; returns False whenever there is only one final
                ' or none.
                If s = FirstFinal() Then Return True Else Return False
            Else
                Return False
            End If
        End Function

        'Function isSecondDblFinal - 04/07/2015 - 4.6z
        Public Shared Function isSecondDblFinal(ByVal s As Integer) As Boolean
            If hasDoubleFinal() = True Then
                ' Picks the later of two finals, which hasCF and hasGT treat as carrying values
                ' forward.
                If s = LastFinal() Then Return True Else Return False
            Else
                Return False
            End If
        End Function

        'Function isEF - 28/03/2015 - 4.6z
        Public Shared Function isEF(ByVal s As Integer) As Boolean
            'IMPORTANT TO USE STATEMENTS LIKE IF isEF...THEN WITHOUT ELSE statement
            If s = LastFinal() Then Return True
        End Function

        'Function isLastOverallSession - 01/09/2015 - 4.6y
        Public Shared Function isLastOverallSession(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in isLastOverallSession! s = " & s)
            End If
            ' Compares s directly with the sum of the three counts, which is the same value as
            ' TotNumSessions.
            If s = NumSessions + NumSemiFinals + NumFinals Then Return True Else Return False
        End Function

        'Function hasCF - 28/03/2015 - 4.6x
        Public Shared Function hasCF(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in hasCF! s = " & s)
            End If

            ' Session 1 never qualifies. With CFtoFinals on, every later session qualifies,
            ' including the semifinal and the finals.
            If CFtoFinals = True And s > 1 Then Return True
            ' Without CFtoFinals, ordinary sessions after the first qualify; for example, with 3
            ' sessions and 1 final, s = 2 and 3 give True and s = 4 gives False.
            If s > 1 And s <= NumSessions Then Return True
            ' The second of two finals qualifies even when CFtoFinals is off; for example, with 1
            ' session and 2 finals, s = 3 gives True.
            If hasDoubleFinal() = True And isSecondDblFinal(s) = True Then Return True

            Return False
        End Function

        'Function hasGT - 28/03/2015 - 4.6x
        Public Shared Function hasGT(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in hasGT! s = " & s)
            End If

            ' hasGT applies exactly the same three rules as hasCF, so both always return the same
            ' value for the same s.
            If CFtoFinals = True And s > 1 Then Return True
            If s > 1 And s <= NumSessions Then Return True
            If hasDoubleFinal() = True And isSecondDblFinal(s) = True Then Return True

            Return False
        End Function

        'Function hasCFGT - 30/07/2014 - 4.6w
        Public Shared Function hasCFGT(ByVal s As Integer) As Boolean
            If tpAutoTest = True Then
                If s < 1 Or s > TotNumSessions() Then MsgBox("Internal Error in hasCFGT! s = " & s)
            End If

            ' True when either predicate holds; with the current rules this equals hasCF(s).
            If hasCF(s) = True Or hasGT(s) = True Then Return True

            Return False
        End Function

    End Class

End Module
