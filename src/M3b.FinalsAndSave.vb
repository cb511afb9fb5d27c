' Works out from the shared competition data whether the final has started or finished and whether
' race counts agree, and writes the whole competition to a text file. FinalStarted and
' FinalFinished each scan every race and line of every heat for one session index and return a
' Boolean array indexed by heat number from 1. FinalsStarted reduces FinalStarted's array to a
' single answer. SaveComp460x writes a version line and then one section for each form from 1 to 8
' whose FormIsSaved flag is set. Each value goes through the SaveVariable, SaveList or
' SaveDictionary overload that matches its type, and every such line has the form "Name, Key=...,
' Value=..." ending in CRLF.
Imports System.IO
Imports ZalvaRel.M14
Imports ZalvaRel.M4


Partial Public Module M3b
    Partial Public Class Comp
        ''' <summary>
        ''' The session index scanned is the one right after all sessions and semi-finals. ReDim
        ''' gives the array OssNumHeats+1 elements, so index 0 is never set and heat h is at index
        ''' h. A heat counts as started as soon as any of its RRE cells is non-blank.
        ''' </summary>
        Public Shared Function FinalStarted() As Boolean()
            'Returns an array with the heat numbers of the final as indexes
            'TRUE in the return array means that result entry of that heat has been started.

            Dim pSessionStarted() As Boolean

            ' Loop counters for the heat, race and line nesting used to address OssRRE.
            Dim myHeat As Integer
            Dim myRace As Integer
            Dim myLine As Integer
            ' Index of the first final, counted after every session and semi-final.
            Dim myTtlSesEtc As Integer

            ' With no finals the array is sized by the heat count of the last ordinary session and
            ' returned with every element False. No RRE is read in this case.
            If NumFinals = 0 Then
                ReDim pSessionStarted(OssNumHeats(NumSessions))
                Return pSessionStarted
            End If

            ' Example: 4 sessions and 1 semi-final give index 6, so heats of session 6 are
            ' scanned.
            myTtlSesEtc = NumSessions + NumSemiFinals + 1
            ' The array is resized again here, so elements start False and only heats with an
            ' entry are flipped.
            ReDim pSessionStarted(OssNumHeats(myTtlSesEtc))

            'All heats in oss
            For myHeat = 1 To OssNumHeats(myTtlSesEtc)

                'all races in heat
                For myRace = 1 To OsxNumRaces(myTtlSesEtc, myHeat)

                    'all lines in race
                    For myLine = 1 To OssNumLines(myTtlSesEtc, myHeat)

                        'Detect a non blank RRE
                        If OssRRE(myTtlSesEtc, myHeat, myRace, myLine) <> "" Then
                            ' There is no early exit, so the remaining races and lines are still
                            ' scanned, but once set the flag is never cleared again.
                            pSessionStarted(myHeat) = True
                        End If
                    Next
                Next myRace
            Next myHeat

            ' Callers index this array with heat numbers 1 to OssNumHeats of the same session
            ' index.
            Return pSessionStarted
        End Function


        ''' <summary>
        ''' Reduces Comp.FinalStarted to one answer, ignoring the B-final heat when LowerFinals is
        ''' on. With no finals the answer comes from frm_OSS.vOpenSession instead.
        ''' </summary>
        Public Shared Function FinalsStarted() As Boolean
            'Returns True if the final should be considered "started"
            ' True means that no changes to tpi lane assignments, or pony subs is allowed

            Dim TotNumSesAndSFs As Integer
            ' Starts False and only becomes True inside the loop, so a final with zero heats
            ' returns False.
            Dim myFinalsStarted As Boolean
            ' This local array shares its name with the function FinalStarted, which is why the
            ' call below is qualified with Comp.
            Dim FinalStarted() As Boolean

            ' Without finals no heat scan happens at all; the result is True exactly when
            ' frm_OSS.vOpenSession() returns 0.
            If NumFinals = 0 Then
                If frm_OSS.vOpenSession() = 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

            ' Same index formula as in FinalStarted, so the loop bound matches the returned
            ' array's size.
            TotNumSesAndSFs = NumSessions + NumSemiFinals + 1
            myFinalsStarted = False

            ' The qualified call reaches the shared function rather than the local array of the
            ' same name.
            FinalStarted = Comp.FinalStarted()
            For h = 1 To OssNumHeats(TotNumSesAndSFs)
                ' Without lower finals any started heat makes the result True. With lower finals
                ' the heat whose number equals B_FinalNum is skipped. Example: B_FinalNum = 2 and
                ' only heat 2 started gives False, while heat 1 started gives True.
                If FinalStarted(h) = True And LowerFinals = False Then
                    ' The first qualifying heat settles the answer, so the loop stops there.
                    myFinalsStarted = True
                    Exit For
                ElseIf FinalStarted(h) = True And LowerFinals = True And h <> B_FinalNum Then
                    myFinalsStarted = True
                    Exit For
                End If
            Next h
            ' False when no heat qualified, including when only the B-final heat had entries.
            Return myFinalsStarted
        End Function

        ''' <summary>
        ''' Builds a per-heat array that is True only when every RRE of that heat is filled. The
        ''' session index is NumSessions + NumSemiFinals + NumFinals, the last final. That differs
        ''' from FinalStarted's index whenever there is more than one final. Example: 4 sessions, 1
        ''' semi-final and 2 finals give index 7 here but 6 in FinalStarted.
        ''' </summary>
        Public Shared Function FinalFinished() As Boolean()
            Dim h As Integer
            Dim myRace As Integer
            Dim myLine As Integer
            ' Index of the last session counted across sessions, semi-finals and finals.
            Dim myTtlSesEtc As Integer
            Dim pFinalFinished() As Boolean

            'This function will check if all heats of the final are completed
            'The function returns an array with the heat numbers as index
            'For a heat TRUE will be returned in that array if all RREs are entered
            'FALSE will thus be returned if any RRE of that heat is blank

            'Deal with sessions only first
            If NumFinals = 0 Then
                ' Without finals every element is False, sized by the last ordinary session's heat
                ' count, and RaceStatusVerified is not called.
                ReDim pFinalFinished(OssNumHeats(NumSessions))
                Return pFinalFinished
            End If

            ' Called before the array is built, so it runs each time finals exist, even if the
            ' scan finds nothing.
            Call RaceStatusVerified()

            'Ok, start by setting all heats to true
            myTtlSesEtc = NumSessions + NumSemiFinals + NumFinals
            ' One element per heat plus index 0, which stays False and is never read by the loops.
            ReDim pFinalFinished(OssNumHeats(myTtlSesEtc))

            ' Starting all heats at True means a heat with zero races or zero lines stays True,
            ' because the inner loops never run for it.
            For h = 1 To OssNumHeats(myTtlSesEtc)
                pFinalFinished(h) = True
            Next h

            'Then loop trough that array and if any RRE is blank set that heat to false
            For h = 1 To OssNumHeats(myTtlSesEtc)
                For myRace = 1 To OsxNumRaces(myTtlSesEtc, h)
                    For myLine = 1 To OssNumLines(myTtlSesEtc, h)
                        ' One blank cell is enough to mark the heat unfinished. There is no exit,
                        ' so later cells are still checked but cannot turn it back to True.
                        If OssRRE(myTtlSesEtc, h, myRace, myLine) = "" Then
                            pFinalFinished(h) = False
                        End If
                    Next
                Next
            Next h

            ' Example: heat 1 fully entered and heat 2 with one blank line gives index 1 True and
            ' index 2 False.
            Return pFinalFinished
        End Function

        ''' <summary>
        ''' Only shows a message box; it reads and changes no competition data.
        ''' </summary>
        Public Shared Sub CreateFirstLast()
            MsgBox("Do Not Use Comp.CreateFirstLast()!")
        End Sub

        ''' <summary>
        ''' Compares each session's race count with session 1's, then, only when there are two
        ''' finals, the two finals with each other. Any mismatch sets the result to False; no
        ''' mismatch leaves it True.
        ''' </summary>
        Public Shared Function EvenRaces() As Boolean
            'Checks if each session or final has the same number of races
            'Returns True if number of races is even in all sessions and if number of races is even in the final and b-final

            Dim myPassed As Boolean
            myPassed = True

            ' Reading key "1" needs a session-1 entry, or Dictionary.Item throws
            ' KeyNotFoundException. The For statement then overwrites this value.
            Dim sn As Integer = _numRaces.Item("1")
            ' The Integer counter is used as the String key, so 3 looks up "3". With one session
            ' or fewer the loop body never runs.
            For sn = 2 To _numSessions
                If _numRaces.Item("1") <> _numRaces.Item(sn) Then
                    ' No early exit, so every session is still compared, but the flag can only go
                    ' from True to False.
                    myPassed = False
                End If
            Next

            ' Finals are compared only when there are exactly two, using the two keys after the
            ' sessions and semi-finals. With 4 sessions and 1 semi-final those keys are "6" and
            ' "7". Semi-finals are never compared, and sessions are never compared with finals.
            If _numFinals = 2 Then
                If _numRaces.Item(_numSessions + _numSemiFinals + 1) <> _numRaces.Item(_numSessions + _numSemiFinals + 2) Then
                    myPassed = False
                End If
            End If

            ' With one session and a number of finals other than two, nothing is compared and the
            ' result is True.
            Return myPassed
        End Function

        ''' <summary>
        ''' StreamWriter opened on a path creates the file or overwrites an existing one, and the
        ''' Using block closes it even if a write throws. Lines appear in exactly the order of the
        ''' Write calls below.
        ''' </summary>
        Public Shared Function SaveComp460x(ByVal fileToSaveTo As String) As Boolean

            Using theWriter As New StreamWriter(fileToSaveTo)

                ' The version line is the three parts joined with no separator. It is the only
                ' line without the "Name, Key=..., Value=..." layout.
                theWriter.WriteLine(sp_thisGP_Version & sp_thisGP_Release & sp_thisGP_Fix)

                ' Both flag dictionaries are written before any form section and regardless of
                ' which forms are saved.
                theWriter.Write(SaveDictionary("FormIsSaved", _formIsSaved))
                theWriter.Write(SaveDictionary("FormHasMandentoryData", _formHasMandentoryData))

                'Form 1
                If FormIsSaved(1) Then

                    ' Each saved section opens with a "Dummy" marker line built by the String
                    ' overload, so it has the same layout as the data lines around it.
                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 1 **********"))
                    theWriter.Write(SaveVariable("Id", _id))
                    theWriter.Write(SaveVariable("Name", _name))
                    theWriter.Write(SaveVariable("Location", _location))
                    theWriter.Write(SaveVariable("Duration", _duration))
                    theWriter.Write(SaveVariable("OneDayComp", _oneDayComp))
                    theWriter.Write(SaveVariable("Type", _type))
                    theWriter.Write(SaveVariable("NumSessions", _numSessions))
                    theWriter.Write(SaveVariable("NumSemiFinals", _numSemiFinals))
                    theWriter.Write(SaveVariable("NumFinals", _numFinals))
                    theWriter.Write(SaveVariable("UseMultiLguPrints", _useMultiLguPrints))
                    theWriter.Write(SaveVariable("StartDate", _startDate))
                    theWriter.Write(SaveVariable("EndDate", _endDate))
                    theWriter.Write(SaveVariable("UpperLeftLogo", _upperLeftLogo))
                    theWriter.Write(SaveVariable("UpperRightLogo", _upperRightLogo))
                    theWriter.Write(SaveVariable("HostName", _hostName))
                    theWriter.Write(SaveVariable("EventLevel", _eventLevel))
                    theWriter.Write(SaveVariable("ClassLevel", _classLevel))
                    theWriter.Write(SaveVariable("AgeGroup", _ageGroup))
                End If

                'Form 2
                If FormIsSaved(2) Then

                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 2 **********"))
                    theWriter.Write(SaveVariable("SpecifyRacesIndividualy", _specifyRacesIndividualy))
                    theWriter.Write(SaveVariable("MaxNumRaces", _maxNumRaces))
                    theWriter.Write(SaveVariable("RaceType", _raceType))
                    ' Dictionaries produce one line per entry in the dictionary's enumeration
                    ' order. The overload is picked by the dictionary's value type.
                    theWriter.Write(SaveDictionary("NumRaces", _numRaces))
                    theWriter.Write(SaveDictionary("RaceName", _raceName))
                    theWriter.Write(SaveDictionary("AfinalOnly", _afinalOnly))

                    theWriter.Write(SaveVariable("NumTBRaces", _numTBRaces))
                    theWriter.Write(SaveDictionary("TB_Race", _tB_Race))

                    theWriter.Write(SaveVariable("UseSwapRacesInEvenHeats", _useSwapRacesInEvenHeats))
                    theWriter.Write(SaveDictionary("SwapRacesInThisSession", _swapRacesInThisSession))
                End If

                'Form 3
                If FormIsSaved(3) Then

                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 3 **********"))
                    theWriter.Write(SaveVariable("LastAddedUnitID", _lastAddedUnitID))
                    theWriter.Write(SaveVariable("LastAddedRiderStartNumber", _lastAddedRiderStartNumber))

                    ' SaveList writes one "UnitID, Key=N/A" line per list entry, so this label can
                    ' repeat many times.
                    theWriter.Write(SaveList("UnitID", _unitID))
                    ' The layout is turned into text here, so the String overload runs rather than
                    ' the LayoutForm3 one.
                    theWriter.Write(SaveVariable("Layout", _layout3.ToString()))
                    theWriter.Write(SaveVariable("UseF3TrainerPanel", _useF3TrainerPanel))
                    ' The label in the file is the quoted string, not the field name: here
                    ' "UseF3Guardian" carries _useF3ParentPanel. Renaming a field leaves the file
                    ' unchanged, but changing a label changes it.
                    theWriter.Write(SaveVariable("UseF3Guardian", _useF3ParentPanel))
                    theWriter.Write(SaveVariable("UseF3Groom", _useGroom))
                    theWriter.Write(SaveVariable("UseF3ArenaParty", _useArenaParty))
                    theWriter.Write(SaveVariable("UseF3AssRef", _useAssRef))
                    theWriter.Write(SaveVariable("UseF3NationalFlags", _useNationalFlags))
                    theWriter.Write(SaveVariable("UseF3AddInfo", _useAddInfo))
                    theWriter.Write(SaveVariable("UseRiderStartNumbers", _useRiderStartNumbers))

                    theWriter.Write(SaveDictionary("UnitName", _unitName))
                    ' Another label that differs from its field: "UnitColor" is written from
                    ' _ridingColor.
                    theWriter.Write(SaveDictionary("UnitColor", _ridingColor))
                    theWriter.Write(SaveDictionary("UnitClub", _unitClub))
                    theWriter.Write(SaveDictionary("UnitPhone", _unitPhone))
                    theWriter.Write(SaveDictionary("UnitEmail", _unitEmail))

                    theWriter.Write(SaveDictionary("TrainerName", _trainerName))
                    theWriter.Write(SaveDictionary("TrainerClub", _trainerClub))
                    theWriter.Write(SaveDictionary("TrainerLicence", _trainerLicence))
                    theWriter.Write(SaveDictionary("TrainerAge", _trainerAge))
                    theWriter.Write(SaveDictionary("TrainerPhone", _trainerPhone))
                    theWriter.Write(SaveDictionary("TrainerEmail", _trainerEmail))

                    theWriter.Write(SaveDictionary("RiderStartNumber", _riderStartNumber))
                    theWriter.Write(SaveDictionary("RiderName", _riderName))
                    theWriter.Write(SaveDictionary("RiderClub", _riderClub))
                    theWriter.Write(SaveDictionary("RiderLicence", _riderLicence))
                    theWriter.Write(SaveDictionary("RiderAge", _riderAge))
                    theWriter.Write(SaveDictionary("RiderPhone", _riderPhone))
                    theWriter.Write(SaveDictionary("RiderEmail", _riderEmail))
                    theWriter.Write(SaveDictionary("RiderHeight", _riderHeight))
                    theWriter.Write(SaveDictionary("RiderWeight", _riderWeight))

                    theWriter.Write(SaveDictionary("PonyName", _ponyName))
                    theWriter.Write(SaveDictionary("PonyLicence", _ponyLicence))
                    theWriter.Write(SaveDictionary("PonyAge", _ponyAge))
                    theWriter.Write(SaveDictionary("PonyHeight", _ponyHeight))
                    ' "PonyGender" is written from _ponySex, and "AssRefGrade" further down from
                    ' _assRefLevel.
                    theWriter.Write(SaveDictionary("PonyGender", _ponySex))
                    theWriter.Write(SaveDictionary("PonyOwner", _ponyOwner))

                    theWriter.Write(SaveDictionary("GuardianName", _guardianName))
                    theWriter.Write(SaveDictionary("GuardianPhone", _guardianPhone))
                    theWriter.Write(SaveDictionary("GuardianEmail", _guardianEmail))

                    theWriter.Write(SaveDictionary("GroomName", _groomName))
                    theWriter.Write(SaveDictionary("GroomPhone", _groomPhone))
                    theWriter.Write(SaveDictionary("GroomEmail", _groomEmail))

                    theWriter.Write(SaveDictionary("ArenaPartyName", _arenaPartyName))
                    theWriter.Write(SaveDictionary("ArenaPartyClub", _arenaPartyClub))
                    theWriter.Write(SaveDictionary("AssRefName", _assRefName))
                    theWriter.Write(SaveDictionary("AssRefClub", _assRefClub))
                    theWriter.Write(SaveDictionary("AssRefGrade", _assRefLevel))
                    theWriter.Write(SaveDictionary("AssRefAge", _assRefAge))
                    ' SaveDictionaryCRLF produces exactly the same text as the String-valued
                    ' SaveDictionary, so a line break inside a value is written as is.
                    theWriter.Write(SaveDictionaryCRLF("AddInfo", _addInfo))

                    theWriter.Write(SaveDictionary("Nationality", _nationality))
                    theWriter.Write(SaveDictionary("F3BulkReadConfig", _f3BulkReadConfig))
                End If

                'Form 4
                If FormIsSaved(4) Then

                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 4 **********"))
                    ' Heat and line counts are written before the draw dictionaries that depend on
                    ' them.
                    theWriter.Write(SaveDictionary("NumHeats", _numHeats))
                    theWriter.Write(SaveDictionary("NumLines", _numLines))

                    theWriter.Write(SaveDictionary("DrawNumber", _drawNumber))
                    theWriter.Write(SaveDictionary("Draw", _draw))

                    theWriter.Write(SaveVariable("MaxNumLines", _maxNumLines))

                    theWriter.Write(SaveVariable("DrawMode", _drawMode))
                    theWriter.Write(SaveVariable("ImgaDrawPartsDone", _imgaDrawPartsDone))

                    theWriter.Write(SaveDictionary("AssistantRefereesType", _assistantRefereesType))
                    theWriter.Write(SaveDictionary("ArenaPartyType", _arenaPartyType))
                End If

                'Form 5
                If FormIsSaved(5) Then

                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 5 **********"))
                    theWriter.Write(SaveVariable("OssStatus", _ossStatus))

                    ' These heat, race and line counts give the index ranges that FinalStarted and
                    ' FinalFinished walk over OssRRE.
                    theWriter.Write(SaveDictionary("OssNumHeats", _ossNumHeats))
                    theWriter.Write(SaveDictionary("OssNumRaces", _ossNumRaces))
                    theWriter.Write(SaveDictionary("OsxNumRaces", _osxNumRaces))
                    theWriter.Write(SaveDictionary("OssNumLines", _ossNumLines))

                    theWriter.Write(SaveDictionary("OssHS", _ossHS))
                    theWriter.Write(SaveDictionary("OssRS", _ossRS))
                    theWriter.Write(SaveDictionary("OssRaces", _ossRaces))
                    theWriter.Write(SaveDictionary("OsxAdvancedRacesMode", _osxAdvancedRacesMode))
                    theWriter.Write(SaveDictionary("OsxRaces", _osxRaces))

                    theWriter.Write(SaveDictionary("OssDraw", _ossDraw))
                    ' The RRE cells whose blank or non-blank state drives FinalStarted and
                    ' FinalFinished.
                    theWriter.Write(SaveDictionary("OssRRE", _ossRRE))
                    theWriter.Write(SaveDictionary("OssTRRE", _ossTRRE))
                    theWriter.Write(SaveDictionary("OssRRS", _ossRRS))

                    theWriter.Write(SaveDictionary("OssUsePP", _ossUsePP))
                    theWriter.Write(SaveDictionary("OssPP", _ossPP))
                    theWriter.Write(SaveDictionary("OssTotal", _ossTotal))
                    theWriter.Write(SaveDictionary("OssCF", _ossCF))
                    theWriter.Write(SaveDictionary("OssGT", _ossGT))
                    theWriter.Write(SaveDictionary("OssPos", _ossPos))

                    theWriter.Write(SaveVariable("TotNumTPIs", _totNumTPIs))
                    theWriter.Write(SaveDictionary("OssTPIName", _ossTPIName))

                    theWriter.Write(SaveVariable("TB1_Exists", _tb1_Exists))
                    theWriter.Write(SaveVariable("TB1_Status", _tb1_Status))
                    theWriter.Write(SaveVariable("TB1_NumGroups", _tb1_NumGroups))
                    theWriter.Write(SaveDictionary("TB1_NumTPIinGroups", _tb1_NumTPIinGroups))
                    theWriter.Write(SaveDictionary("TB1_GroupDescription", _tb1_GroupDescription))
                    theWriter.Write(SaveDictionary("TB1_StartLowestFinal", _tb1_StartLowestFinal))
                    theWriter.Write(SaveDictionary("TB1_Processed", _tb1_Processed))
                    theWriter.Write(SaveDictionary("TB1_Pos", _tb1_Pos))
                    theWriter.Write(SaveDictionary("TB1_UnitID", _tb1_UnitID))

                    theWriter.Write(SaveVariable("TB2_Exists", _tb2_Exists))
                    theWriter.Write(SaveVariable("TB2_Status", _tb2_Status))
                    theWriter.Write(SaveVariable("TB2_NumGroups", _tb2_NumGroups))
                    theWriter.Write(SaveDictionary("TB2_NumTPIinGroups", _tb2_NumTPIinGroups))
                    theWriter.Write(SaveDictionary("TB2_GroupDescription", _tb2_GroupDescription))
                    theWriter.Write(SaveDictionary("TB2_StartLowestFinal", _tb2_StartLowestFinal))
                    theWriter.Write(SaveDictionary("TB2_Processed", _tb2_Processed))
                    theWriter.Write(SaveDictionary("TB2_Pos", _tb2_Pos))
                    theWriter.Write(SaveDictionary("TB2_UnitID", _tb2_UnitID))

                    theWriter.Write(SaveDictionary("TBeF", _tbeF))
                    theWriter.Write(SaveDictionary("TBeFPos", _tbeFPos))
                    theWriter.Write(SaveDictionary("TBeFGroup", _tbeFGroup))

                    theWriter.Write(SaveVariable("SesPreResCreated", _sesPreResCreated))

                    theWriter.Write(SaveVariable("OssTestMode", _ossTestMode))
                    theWriter.Write(SaveVariable("OssAutoUploadMode", _ossAutoUploadMode))
                    theWriter.Write(SaveVariable("AssistLiveStream", _assistLiveStream))

                    theWriter.Write(SaveVariable("SfPopMethod", _sfPopMethod))
                    theWriter.Write(SaveVariable("OssCountBack", _ossCountBack))
                    theWriter.Write(SaveVariable("CftoFinals", _cftoFinals))

                    theWriter.Write(SaveVariable("PosMode", _posMode))
                    theWriter.Write(SaveVariable("TotalsOnly", _totalsOnly))
                    ' LowerFinals and B_FinalNum, written just below, are the two values
                    ' FinalsStarted uses to skip the B-final heat.
                    theWriter.Write(SaveVariable("LowerFinals", _lowerFinals))
                    theWriter.Write(SaveVariable("NumUpperFinals", _numUpperFinals))
                    theWriter.Write(SaveVariable("NumLowerFinals", _numLowerFinals))
                    theWriter.Write(SaveVariable("B_FinalNum", _b_FinalNum))

                    theWriter.Write(SaveVariable("OssTPIIDType", _ossTPIIDType))
                    theWriter.Write(SaveDictionary("OssTPIHatColName", _ossTPIHatColName))
                    theWriter.Write(SaveDictionary("OssTPIHatColShortCode", _ossTPIHatColShortCode))
                    theWriter.Write(SaveDictionary("OssTPIHatColor", _ossTPIHatColor))
                    theWriter.Write(SaveVariable("OssTPICustomIDUsed", _ossTPICustomIDUsed))
                    theWriter.Write(SaveDictionary("OssTPICustomID", _ossTPICustomID))

                    theWriter.Write(SaveVariable("DefaultStartWeekday", _defaultStartWeekday))
                    theWriter.Write(SaveVariable("DefaultStartTime", _defaultStartTime))
                    theWriter.Write(SaveVariable("DefaultArena", _defaultArena))
                    theWriter.Write(SaveDictionary("HeatStartWeekday", _heatStartWeekday))
                    theWriter.Write(SaveDictionary("HeatStartTime", _heatStartTime))
                    theWriter.Write(SaveDictionary("HeatArena", _heatArena))

                    theWriter.Write(SaveVariable("NumRaceNameOverrides", _numRaceNameOverrides))
                End If

                'Form 6
                If FormIsSaved(6) Then

                    ' Form 6 holds only single values, so this section has no keyed lines apart
                    ' from the marker.
                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 6 **********"))

                    theWriter.Write(SaveVariable("F6PrintType", _f6PrintType))
                    theWriter.Write(SaveVariable("F6Heading", _f6Heading))
                    theWriter.Write(SaveVariable("F6HeadingStd", _f6HeadingStd))
                    theWriter.Write(SaveVariable("F6HeadingCust", _f6HeadingCust))
                    theWriter.Write(SaveVariable("F6Header", _f6Header))
                    theWriter.Write(SaveVariable("F6Footer", _f6Footer))

                    theWriter.Write(SaveVariable("F6AddText1", _f6AddText1))
                    theWriter.Write(SaveVariable("F6AddText2", _f6AddText2))

                    theWriter.Write(SaveVariable("F6GroupName", _f6GroupName))
                    theWriter.Write(SaveVariable("F6TrainerName", _f6TrainerName))
                    theWriter.Write(SaveVariable("F6TrainerPhone", _f6TrainerPhone))
                    theWriter.Write(SaveVariable("F6RiderName", _f6RiderName))
                    theWriter.Write(SaveVariable("F6RiderPhone", _f6RiderPhone))
                    theWriter.Write(SaveVariable("F6PonyName", _f6PonyName))

                    theWriter.Write(SaveVariable("F6CustHeadingText", _f6CustHeadingText))
                    theWriter.Write(SaveVariable("F6AddInfoText1", _f6AddInfoText1))
                    theWriter.Write(SaveVariable("F6AddInfoText2", _f6AddInfoText2))
                End If

                'Form 7
                If FormIsSaved(7) Then

                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 7 **********"))
                    theWriter.Write(SaveVariable("ApWarnUserAboutTpiUpdates", _apWarnUserAboutTpiUpdates))


                    ' Form 7 and Form 8 write the same label set, one with the "Ap" prefix and one
                    ' with "Ar", from separate fields.
                    theWriter.Write(SaveVariable("ApLinesSes", _apLinesSes))
                    theWriter.Write(SaveVariable("ApLinesSF", _apLinesSF))
                    theWriter.Write(SaveVariable("ApLinesFin", _apLinesFin))
                    theWriter.Write(SaveVariable("ApDistSesNormal", _apDistSesNormal))
                    theWriter.Write(SaveVariable("ApDistSfNormal", _apDistSfNormal))
                    theWriter.Write(SaveVariable("ApDistFinNormal", _apDistFinNormal))
                    theWriter.Write(SaveVariable("ApDistSesDouble", _apDistSesDouble))
                    theWriter.Write(SaveVariable("ApDistSfDouble", _apDistSfDouble))
                    theWriter.Write(SaveVariable("ApDistFinDouble", _apDistFinDouble))
                    theWriter.Write(SaveDictionary("ApNumHeats", _apNumHeats))
                    theWriter.Write(SaveDictionary("ApNumLines", _apNumLines))

                    theWriter.Write(SaveVariable("ApMaxNumHeats", _apMaxNumHeats))
                    theWriter.Write(SaveVariable("ApMaxGenLines", _apMaxGenLines))
                    theWriter.Write(SaveVariable("ApMaxNumLines", _apMaxNumLines))
                    theWriter.Write(SaveVariable("ApMaxNumLinesSes", _apMaxNumLinesSes))
                    theWriter.Write(SaveVariable("ApMaxNumLinesSF", _apMaxNumLinesSF))
                    theWriter.Write(SaveVariable("ApMaxNumLinesFin", _apMaxNumLinesFin))

                    theWriter.Write(SaveDictionary("Ap", _ap))
                End If

                'Form 8
                If FormIsSaved(8) Then

                    ' Same layout as Form 7 with "Ar" labels; the section is written only when
                    ' form 8's FormIsSaved flag is set.
                    theWriter.Write(SaveVariable("Dummy", "********************************** Form 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 8 **********"))
                    theWriter.Write(SaveVariable("ArWarnUserAboutTpiUpdates", _arWarnUserAboutTpiUpdates))


                    theWriter.Write(SaveVariable("ArLinesSes", _arLinesSes))
                    theWriter.Write(SaveVariable("ArLinesSF", _arLinesSF))
                    theWriter.Write(SaveVariable("ArLinesFin", _arLinesFin))
                    theWriter.Write(SaveVariable("ArDistSesNormal", _arDistSesNormal))
                    theWriter.Write(SaveVariable("ArDistSfNormal", _arDistSfNormal))
                    theWriter.Write(SaveVariable("ArDistFinNormal", _arDistFinNormal))
                    theWriter.Write(SaveVariable("ArDistSesDouble", _arDistSesDouble))
                    theWriter.Write(SaveVariable("ArDistSfDouble", _arDistSfDouble))
                    theWriter.Write(SaveVariable("ArDistFinDouble", _arDistFinDouble))
                    theWriter.Write(SaveDictionary("ArNumHeats", _arNumHeats))
                    theWriter.Write(SaveDictionary("ArNumLines", _arNumLines))

                    theWriter.Write(SaveVariable("ArMaxNumHeats", _arMaxNumHeats))
                    theWriter.Write(SaveVariable("ArMaxGenLines", _arMaxGenLines))
                    theWriter.Write(SaveVariable("ArMaxNumLines", _arMaxNumLines))
                    theWriter.Write(SaveVariable("ArMaxNumLinesSes", _arMaxNumLinesSes))
                    theWriter.Write(SaveVariable("ArMaxNumLinesSF", _arMaxNumLinesSF))
                    theWriter.Write(SaveVariable("ArMaxNumLinesFin", _arMaxNumLinesFin))

                    theWriter.Write(SaveDictionary("Ar", _ar))
                End If
            End Using 'The file Closes here (thanks to "Using")

        End Function

        ''' <summary>
        ''' Single values get "Key=N/A" so every line has the same three parts as a dictionary
        ''' entry. Example: ("Name", "Cup") gives "Name, Key=N/A, Value=Cup" plus CRLF. The value is
        ''' neither quoted nor escaped.
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As String) As String
            Return myVarName & ", Key=N/A, Value=" & myVar & vbCrLf
        End Function

        ''' <summary>
        ''' The &amp; operator turns the number into its decimal text, so 12 is written as "12".
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As Integer) As String
            Return myVarName & ", Key=N/A, Value=" & myVar & vbCrLf
        End Function

        ''' <summary>
        ''' Booleans are written as "True" or "False".
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As Boolean) As String
            Return myVarName & ", Key=N/A, Value=" & myVar & vbCrLf
        End Function

        ''' <summary>
        ''' Date.ToString uses the current culture's format, so the same date can be written
        ''' differently on machines with different regional settings.
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As Date) As String
            Return myVarName & ", Key=N/A, Value=" & myVar.ToString & vbCrLf
        End Function

        ''' <summary>
        ''' The status text comes from M4.TBS2String, not from ToString.
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As M14.TBStatus) As String
            Return myVarName & ", Key=N/A, Value=" & M4.TBS2String(myVar) & vbCrLf
        End Function

        ''' <summary>
        ''' The layout is written through its own ToString.
        ''' </summary>
        Public Shared Function SaveVariable(ByVal myVarName As String, ByVal myVar As M14.LayoutForm3) As String
            Return myVarName & ", Key=N/A, Value=" & myVar.ToString() & vbCrLf
        End Function

        ''' <summary>
        ''' The result starts as Nothing, which &amp; treats as an empty string. An empty list
        ''' returns Nothing, and StreamWriter.Write with a null string writes nothing, so the label
        ''' is absent from the file.
        ''' </summary>
        Public Shared Function SaveList(ByVal myVarName As String, ByVal myList As Generic.List(Of String)) As String
            Dim myListAsString As String = Nothing
            For Each listEntry As String In myList
                myListAsString = myListAsString & myVarName & ", Key=N/A, Value=" & listEntry & vbCrLf
            Next
            Return myListAsString
        End Function

        ''' <summary>
        ''' Writes one line per entry, with key and value written raw. An empty dictionary returns
        ''' Nothing, so no line is written for that label.
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, String)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, String) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' The body matches the String-valued SaveDictionary, so the file gives no sign of which of
        ''' the two wrote a line.
        ''' </summary>
        Public Shared Function SaveDictionaryCRLF(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, String)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, String) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value & vbCrLf
            Next
            Return myDictionaryAsString
        End Function


        ''' <summary>
        ''' Integer values are turned into decimal text by &amp;. Example: key "2", value 5 gives
        ''' "NumRaces, Key=2, Value=5".
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, Integer)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, Integer) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' Each Boolean value is written as "True" or "False".
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, Boolean)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, Boolean) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' Heat statuses are turned into text by M4.HS2String before being written.
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, HeatStatus)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, HeatStatus) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & M4.HS2String(pair.Value) & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' Race statuses are turned into text by M4.RS2String.
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, RaceStatus)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, RaceStatus) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & M4.RS2String(pair.Value) & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' ToArgb packs alpha, red, green and blue into one signed 32-bit number. For example,
        ''' opaque white is written as -1 and opaque black as -16777216.
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, Drawing.Color)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, Drawing.Color) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value.ToArgb & vbCrLf
            Next
            Return myDictionaryAsString
        End Function

        ''' <summary>
        ''' Date and DateTime are the same type in Visual Basic. Values use the culture-dependent
        ''' ToString, as in the single-Date overload.
        ''' </summary>
        Public Shared Function SaveDictionary(ByVal myVarName As String, ByVal myDictionary As Generic.Dictionary(Of String, DateTime)) As String
            Dim myDictionaryAsString As String = Nothing
            For Each pair As KeyValuePair(Of String, Date) In myDictionary
                myDictionaryAsString = myDictionaryAsString & myVarName & ", Key=" & pair.Key & ", Value=" & pair.Value.ToString & vbCrLf
            Next
            Return myDictionaryAsString
        End Function


    End Class
End Module
