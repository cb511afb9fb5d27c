' Classifies, names and reports the progress of a competition's stages, numbered with the sessions
' first (1 to NumSessions), then the semi-final at NumSessions + 1, then the finals.
' Classification and description functions map a stage number to a SessionType or to display text
' built from the txtComT texts. The status functions scan the per-heat statuses (OssHS), per-race
' statuses (OssRS) and entered results (OssRRE per race and line, OssTRRE per line in totals-only
' mode), where a result counts as entered when its string is not empty. Several status functions
' combine these scans, such as UnitToReCalculate, which merges the started checks into one numeric
' code. ClearDict empties one shared collection chosen by name.
Partial Module M3b
    Partial Public NotInheritable Class Comp

#Region " SESSIONS, SEMIFINALS AND FINALS"


        'Is this a Session, a Semi-Final or a Final?
        Public Shared Function isSessionType(ByVal s As Integer) As SessionType
            ' The range check runs only when tpAutoTest is set and only shows a message; execution
            ' continues and the classification below is still attempted for the out-of-range
            ' number.
            If tpAutoTest AndAlso (s < 1 Or s > TotNumSessions()) Then
                MsgBox("Internal Error in SessionType! " &
                       "s = " & s)
            End If

            ' Checks run in the order session, semi-final, final, so a number is classified by the
            ' first predicate that accepts it; the first session gets S1 and every later session
            ' shares S234.
            If isSession(s) = True Then
                If isFirstSession(s) = True Then
                    Return SessionType.S1
                Else
                    Return SessionType.S234
                End If
            ElseIf isSemiFinal(s) = True Then
                Return SessionType.SF
            ElseIf isFinal(s) = True Then
                ' With a single final every final number maps to FS; with a double final,
                ' isFirstDblFinal alone separates F1 from F2, so any final that is not the first
                ' leg becomes F2 without an isSecondDblFinal test.
                If hasDoubleFinal() = False Then
                    Return SessionType.FS
                ElseIf isFirstDblFinal(s) = True Then
                    Return SessionType.F1
                Else
                    Return SessionType.F2
                End If
            End If
            MsgBox("Error in SessionType")
        End Function

        ''' <summary>
        ''' Builds the display name of stage cS; mergeDoubleFinals gives both legs of a double final
        ''' one shared name, and useDeterminer picks the variant that starts with "the".
        ''' </summary>
        Public Shared Function SessionDesc(ByVal cS As Integer,
                                           Optional ByVal mergeDoubleFinals As Boolean = False,
                                           Optional ByVal useDeterminer As Boolean = False) As String

            Dim sesName As String = "ERROR"

            If isSession(cS) Then
                ' When the competition has a single session it is both first and last, so it gets
                ' the plain session name with no number instead of the numbered text.
                If isFirstSession(cS) And isLastSession(cS) Then Return txtComT200
                ' Numbered names exist only for sessions 1 to 4.
                Select Case cS
                    Case 1
                        Return txtComT201 ' "Session 1"
                    Case 2
                        Return txtComT202 ' "Session 2"
                    Case 3
                        Return txtComT203 ' "Session 3"
                    Case 4
                        Return txtComT204 ' "Session 4"
                End Select

            ElseIf isSemiFinal(cS) Then
                If useDeterminer Then Return txtComT214 ' "the Semi-Final"
                Return txtComT205 ' "Semi-Final"

            ElseIf isFinal(cS) Then
                ' Example: with a double final, mergeDoubleFinals False and useDeterminer True,
                ' the first leg returns txtComT212 and the second txtComT213; with
                ' mergeDoubleFinals True both legs return txtComT211.
                If hasDoubleFinal() Then
                    If mergeDoubleFinals Then
                        If useDeterminer Then Return txtComT211 '"the Double-Final"
                        Return txtComT209 '"Double-Final"
                    Else
                        If isFirstDblFinal(cS) Then
                            If useDeterminer Then Return txtComT212 '"the first Double-Final"
                            Return txtComT207 '"First Double-Final"
                        ElseIf isSecondDblFinal(cS) Then
                            If useDeterminer Then Return txtComT213 '"the second Double-Final"
                            Return txtComT208 '"Second Double-Final"
                        End If
                    End If
                Else
                    If useDeterminer Then Return txtComT210 '"the Final"
                    Return txtComT206 '"Final"
                End If
            Else
                If tpAutoTest Then MsgBox("Internal Error. Session is not Session, SF or Final!")
                Return "Error"
            End If

        End Function

        ''' <summary>
        ''' Builds the label of heat h in stage s. Session heats are the heat text plus h, preceded
        ''' by txtComT200 and the session number when standaloneSession is set; semi-final heats are
        ''' the semi-final name plus h, with no determiner.
        ''' </summary>
        Public Shared Function HeatDesc(ByVal s As Integer,
                                        ByVal h As Integer,
                                        ByVal totNumHeats As Integer,
                                        Optional ByVal foreward As Boolean = True,
                                        Optional ByVal standaloneSession As Boolean = False,
                                        Optional ByVal standaloneDblFin As Boolean = False,
                                        Optional ByVal useDeterminer As Boolean = False) As String

            Dim sFCS As String = Nothing
            Dim temp As String

            temp = "ERROR!"

            If isSession(s) Then
                If standaloneSession Then
                    Return txtComT200 & " " & s & ", " & txtComT112 & " " & h
                Else
                    Return txtComT112 & " " & h
                End If

            ElseIf isSemiFinal(s) Then
                Return txtComT205 & " " & h ' Semi-Final
            ElseIf isFinal(s) Then
                ' Final heats are named by a character, not a number: FinalCharSequence, built
                ' from foreward and totNumHeats, returns a string whose h-th character (Mid is
                ' 1-based) names heat h, so for h = 2 the second character is used; an h beyond
                ' the string's length makes Mid return an empty string.
                sFCS = FinalCharSequence(foreward, totNumHeats)
                temp = Mid(sFCS, h, 1) & "-" & txtComT206 ' Final
                ' Prefixes go on in order, first the leg ordinal when standaloneDblFin is set on a
                ' double final, then "the", so the result reads "the 1st. " followed by the
                ' character, a hyphen and the final name; without a double final standaloneDblFin
                ' has no effect.
                If hasDoubleFinal() Then
                    If isFirstDblFinal(s) Then
                        If standaloneDblFin Then temp = "1st. " & temp
                    Else ' Second Dbl Fin
                        If standaloneDblFin Then temp = "2nd. " & temp
                    End If
                End If
                If useDeterminer Then temp = "the " & temp
                Return temp
            Else
                If tpAutoTest Then MsgBox("Internal Error. Session is not Session, SF or Final!")
                Return "Error"
            End If
        End Function

        ''' <summary>
        ''' Maps the competition Type code ("Ind", "Pair", "Team") to the singular word for one
        ''' entrant; allLowerCase lowercases the result.
        ''' </summary>
        Public Shared Function DisplayTypeSingel(Optional ByVal allLowerCase As Boolean = False) As String
            Dim myString As String = Nothing
            Select Case Type
                Case "Ind"
                    myString = "Rider"
                Case "Pair"
                    myString = "Pair"
                Case "Team"
                    myString = "Team"
                Case Else
                    If tpAutoTest Then MsgBox("Internal Error in Comp.DisplayTypeSingel, " &
                                            "Invalid CompType = " & Type)
            End Select
            If allLowerCase Then Return myString.ToLower
            Return myString
        End Function
        ''' <summary>
        ''' Same mapping as DisplayTypeSingel but plural, so "Ind" becomes "Riders".
        ''' </summary>
        Public Shared Function DisplayTypePlural(Optional ByVal allLowerCase As Boolean = False) As String
            Dim myString As String = Nothing
            Select Case Type
                Case "Ind"
                    myString = "Riders"
                Case "Pair"
                    myString = "Pairs"
                Case "Team"
                    myString = "Teams"
                Case Else
                    If tpAutoTest Then MsgBox("Internal Error in Comp.DisplayTypePlural, " &
                                            "Invalid CompType = " & Type)
            End Select

            If allLowerCase Then Return myString.ToLower
            Return myString
        End Function
        ''' <summary>
        ''' Same mapping as the singular form except that "Ind" reads "Individual", naming the kind
        ''' of competition rather than an entrant.
        ''' </summary>
        Public Shared Function DisplayTypeAsText(Optional ByVal allLowerCase As Boolean = False) As String
            Dim myString As String = Nothing
            Select Case Type
                Case "Ind"
                    myString = "Individual"
                Case "Pair"
                    myString = "Pair"
                Case "Team"
                    myString = "Team"
                Case Else
                    If tpAutoTest Then MsgBox("Internal Error in Comp.DisplayTypeAsText, " &
                                            "Invalid CompType = " & Type)
            End Select

            If allLowerCase Then Return myString.ToLower
            Return myString
        End Function

        ''' <summary>
        ''' Each key matches its backing field's name without the underscore, apart from letter
        ''' case, e.g. "OssRRE" clears _ossRRE. An unknown key clears nothing and is reported only
        ''' when tpAutoTest is set.
        ''' </summary>
        Public Shared Sub ClearDict(ByVal myDict As String)
            Select Case myDict
                Case "Nationality" : _nationality.Clear()
                Case "UnitName" : _unitName.Clear()
                Case "NumHeats" : _numHeats.Clear()
                Case "NumLines" : _numLines.Clear()
                Case "Draw" : _draw.Clear()
                Case "DrawNumber" : _drawNumber.Clear()
                Case "AssistantRefereesType" : _assistantRefereesType.Clear()
                Case "ArenaPartyType" : _arenaPartyType.Clear()

                Case "OssNumHeats" : _ossNumHeats.Clear()
                Case "OsxNumRaces" : _osxNumRaces.Clear()
                Case "OssNumLines" : _ossNumLines.Clear()
                Case "OssHS" : _ossHS.Clear()
                Case "OssRS" : _ossRS.Clear()
                Case "OsxAdvancedRacesMode" : _osxAdvancedRacesMode.Clear()
                Case "OsxRaces" : _osxRaces.Clear()
                Case "OssDraw" : _ossDraw.Clear()
                Case "OssRRE" : _ossRRE.Clear()
                Case "OssTRRE" : _ossTRRE.Clear()
                Case "OssUsePP" : _ossUsePP.Clear()
                Case "OssPP" : _ossPP.Clear()
                Case "OssTotal" : _ossTotal.Clear()
                Case "OssCF" : _ossCF.Clear()
                Case "OssGT" : _ossGT.Clear()
                Case "OssPos" : _ossPos.Clear()

                Case "OssTPIName" : _ossTPIName.Clear()

                Case "TB1_NumTPIinGroups" : _tb1_NumTPIinGroups.Clear()
                Case "TB1_GroupDescription" : _tb1_GroupDescription.Clear()
                Case "TB1_StartLowestFinal" : _tb1_StartLowestFinal.Clear()
                Case "TB1_Processed" : _tb1_Processed.Clear()
                Case "TB1_Pos" : _tb1_Pos.Clear()
                Case "TB1_UnitID" : _tb1_UnitID.Clear()

                Case "TB2_NumTPIinGroups" : _tb2_NumTPIinGroups.Clear()
                Case "TB2_GroupDescription" : _tb2_GroupDescription.Clear()
                Case "TB2_StartLowestFinal" : _tb2_StartLowestFinal.Clear()
                Case "TB2_Processed" : _tb2_Processed.Clear()
                Case "TB2_Pos" : _tb2_Pos.Clear()
                Case "TB2_UnitID" : _tb2_UnitID.Clear()
                Case "TBeF" : _tbeF.Clear()
                Case "TBeFPos" : _tbeFPos.Clear()
                Case "TBeFGroup" : _tbeFGroup.Clear()

                Case "OSSTPIHatColName" : _ossTPIHatColName.Clear()
                Case "OSSTPIHatColShortCode" : _ossTPIHatColShortCode.Clear()
                Case "OSSTPIHatColor" : _ossTPIHatColor.Clear()
                Case "OSSTPICustomID" : _ossTPICustomID.Clear()

                Case "HeatStartWeekday" : _heatStartWeekday.Clear()
                Case "HeatStartTime" : _heatStartTime.Clear()
                Case "HeatArena" : _heatArena.Clear()

                Case "AP" : _ap.Clear()
                Case "ApNumHeats" : _apNumHeats.Clear()
                Case "ApNumLines" : _apNumLines.Clear()

                Case "AR" : _ar.Clear()
                Case "ArNumHeats" : _arNumHeats.Clear()
                Case "ArNumLines" : _arNumLines.Clear()

                Case Else
                    If tpAutoTest Then MsgBox("Sub Comp.ClearDict can't Clear " & myDict)
            End Select
        End Sub

        ''' <summary>
        ''' True only when every race of heat cH in stage cS has status Closed; a heat with zero
        ''' races yields True.
        ''' </summary>
        Public Shared Function AllRacesClosed(ByVal cS As Integer, ByVal cH As Integer) As Boolean
            Dim r As Integer
            For r = 1 To OsxNumRaces(cS, cH)
                If OssRS(cS, cH, r) <> RaceStatus.Closed Then Return False
            Next r
            Return True
        End Function

        ''' <summary>
        ''' Returns a code for which stage groups have started: 1 for sessions, 2 for the
        ''' semi-final, 3 for finals, 0 for none.
        ''' </summary>
        Public Shared Function UnitToReCalculate() As Integer
            Dim tempString As String = ""
            If NumSemiFinals = 0 Then
                If FinalsStarted() Then Return 3
                If SessionsStarted() Then Return 1
                Return 0

            ElseIf NumSemiFinals = 1 AndAlso LowerFinals = False Then
                ' Without lower finals the latest started group is tested first, so once finals
                ' have started the result is 3 even though sessions and the semi-final have
                ' started too.
                If FinalsStarted() Then Return 3
                If SemiFinalsStarted() Then Return 2
                If SessionsStarted() Then Return 1
                Return 0

            ElseIf NumSemiFinals = 1 AndAlso LowerFinals = True Then
                ' With lower finals the code is built from digits instead of picking one value.
                ' The semi-final started while final 1 has not, plus finals started, gives "2" &
                ' "3" = 23; only finals started gives 3; only the semi-final gives 2; nothing
                ' gives "0".
                If SessionsStarted() = True _
                And SemiFinalsStarted() = False _
                And FinalsStarted() = False Then Return 1

                If SemiFinalsStarted() = True _
                And FinalStarted(1) = False Then tempString = "2"

                If FinalsStarted() Then tempString = tempString & "3"

                If tempString = "" Then tempString = "0"
                Return CInt(tempString)
            End If
        End Function

        ''' <summary>
        ''' Returns one of four strings: "NotOpenedYet", "Closed", "OpenNotStarted" or
        ''' "OpenStarted". Heat statuses first give a coarse state, then an open session is split by
        ''' whether any result has been entered.
        ''' </summary>
        Public Shared Function SessionStatus(ByVal cS As Integer) As String
            Dim cH As Integer
            Dim cL As Integer
            Dim cR As Integer
            Dim foundOpen As Boolean = False
            Dim foundNotOpenedYet As Boolean = False
            Dim foundSomeClosed As Boolean = False
            Dim returnvalue As String = "NotOpenedYet"

            For cH = 1 To OssNumHeats(cS)
                If OssHS(cS, cH) = HeatStatus.Active Then foundOpen = True
                If OssHS(cS, cH) = HeatStatus.NotOpenedYet Then foundNotOpenedYet = True
                If OssHS(cS, cH) = HeatStatus.Closed _
                Or OssHS(cS, cH) = HeatStatus.ClosedSorted Then foundSomeClosed = True
            Next cH
            ' Any Active heat makes the session open, and so does a mix of NotOpenedYet and closed
            ' heats: heats Closed, NotOpenedYet, NotOpenedYet give "Open". Only all-closed heats
            ' give "Closed"; zero heats leave every flag False and give "NotOpenedYet".
            If foundOpen Then
                returnvalue = "Open"
            ElseIf foundNotOpenedYet = True AndAlso (foundOpen = True _
                  Or foundSomeClosed = True) Then
                returnvalue = "Open"
            ElseIf foundSomeClosed = True AndAlso foundOpen = False _
                  AndAlso foundNotOpenedYet = False Then
                returnvalue = "Closed"
            Else
                returnvalue = "NotOpenedYet"
            End If

            If returnvalue = "Open" Then
                returnvalue = "OpenNotStarted"
                ' In totals-only mode the started test reads the per-line totals OssTRRE;
                ' otherwise any non-empty per-race result OssRRE marks the session as started. The
                ' loops do not stop at the first hit, which leaves the result unchanged.
                If TotalsOnly = True Then
                    For cH = 1 To OssNumHeats(cS)
                        For cL = 1 To OssNumLines(cS, cH)
                            If OssTRRE(cS, cH, cL) <> "" Then
                                returnvalue = "OpenStarted"
                            End If
                        Next cL
                    Next cH
                Else
                    For cH = 1 To OssNumHeats(cS)
                        For cR = 1 To OsxNumRaces(cS, cH)
                            For cL = 1 To OssNumLines(cS, cH)
                                If OssRRE(cS, cH, cR, cL) <> "" Then
                                    returnvalue = "OpenStarted"
                                End If
                            Next cL
                        Next cR
                    Next cH
                End If
            End If
            If returnvalue = "Closed" And returnvalue = "OpenNotStarted" And _
            returnvalue = "OpenStarted" And returnvalue = "NotOpenedYet" Then
                MsgBox("Internal Error!")
            End If
            Return returnvalue
        End Function

        ''' <summary>
        ''' Returns at the first heat with any entered race result; in totals-only mode
        ''' HeatHasNoPoints also counts entered OssTRRE totals, so a heat holding only totals makes
        ''' the session started.
        ''' </summary>
        Public Shared Function SessionStarted(ByVal cS As Integer) As Boolean
            Dim cH As Integer
            Dim cR As Integer
            Dim cL As Integer
            For cH = 1 To OssNumHeats(cS)
                For cR = 1 To OsxNumRaces(cS, cH)
                    For cL = 1 To OssNumLines(cS, cH)
                        If OssRRE(cS, cH, cR, cL) <> "" Then
                            Return True
                        End If
                    Next cL
                Next cR
                ' In totals-only mode the points are the totals entered for each line.
                If TotalsOnly AndAlso Not HeatHasNoPoints(cS, cH) Then Return True
            Next cH
            Return False
        End Function

        ''' <summary>
        ''' Looks only at session 1 and only at per-race results OssRRE; the found flag with an Exit
        ''' For at each loop level breaks out of all three loops at the first entry.
        ''' </summary>
        Public Shared Function SessionsStarted() As Boolean
            Dim found As Boolean = False
            Dim cH As Integer
            Dim cR As Integer
            Dim cL As Integer
            For cH = 1 To OssNumHeats(1)
                For cR = 1 To OsxNumRaces(1, cH)
                    For cL = 1 To OssNumLines(1, cH)
                        If OssRRE(1, cH, cR, cL) <> "" Then
                            found = True
                            Exit For
                        End If
                    Next cL
                    If found = True Then Exit For
                Next cR
                If found = True Then Exit For
            Next cH
            Return found
        End Function

        Public Shared Function SessionPopulated(ByVal cS As Integer) As Boolean
            ' Check if the session is set up, i.e. if all draw informations are populated
            Dim cH As Integer
            Dim cL As Integer
            ' For a number that is not a session it shows a message and returns Nothing, which as
            ' a Boolean is False.
            If isSession(cS) = False Then
                MsgBox("This is not a session")
                Return Nothing
            End If
            ' Any empty OssDraw entry on any line of any heat means not populated; a session with
            ' no heats counts as populated.
            For cH = 1 To OssNumHeats(cS)
                For cL = 1 To OssNumLines(cS, cH)
                    If OssDraw(cS, cH, cL) = "" Then Return False
                Next cL
            Next cH
            Return True
        End Function
        ''' <summary>
        ''' True when every heat is Closed or ClosedSorted; with zero heats the flag keeps its
        ''' initial True, and the loop never stops early.
        ''' </summary>
        Public Shared Function SessionClosed(ByVal cS As Integer) As Boolean
            Dim cH As Integer
            Dim found As Boolean = True
            For cH = 1 To OssNumHeats(cS)
                If OssHS(cS, cH) = HeatStatus.Closed Or
                OssHS(cS, cH) = HeatStatus.ClosedSorted Then
                Else
                    found = False
                End If
            Next cH
            Return found
        End Function
        ''' <summary>
        ''' Only the last session, number NumSessions, is examined, and any heat that is neither
        ''' NotOpenedYet nor Active counts as closed.
        ''' </summary>
        Public Shared Function AllSessionsClosed() As Boolean
            Dim cS As Integer = NumSessions
            Dim cH As Integer
            For cH = 1 To OssNumHeats(cS)
                If OssHS(cS, cH) = HeatStatus.NotOpenedYet _
                Or OssHS(cS, cH) = HeatStatus.Active Then Return False
            Next cH
            Return True
        End Function
        ''' <summary>
        ''' RaceStatusVerified runs first for its consistency check and message, and its result is
        ''' not used here; then every race of every heat in the last session must be Closed.
        ''' </summary>
        Public Shared Function AllSessionRacesClosed() As Boolean
            RaceStatusVerified()
            Dim cS As Integer = NumSessions
            Dim cH As Integer
            Dim cR As Integer
            For cH = 1 To OssNumHeats(cS)
                For cR = 1 To OsxNumRaces(cS, cH)
                    If OssRS(cS, cH, cR) <> RaceStatus.Closed Then Return False
                Next cR
            Next cH
            Return True

        End Function
        ''' <summary>
        ''' The semi-final is stage NumSessions + 1; with no semi-final the answer is False without
        ''' touching that index. Started means any OssRRE entry in any heat.
        ''' </summary>
        Public Shared Function SemiFinalsStarted() As Boolean
            If NumSemiFinals = 0 Then Return False
            Dim cS As Integer = NumSessions + 1
            Dim cH As Integer
            Dim cR As Integer
            Dim cL As Integer
            For cH = 1 To OssNumHeats(cS)
                For cR = 1 To OsxNumRaces(cS, cH)
                    For cL = 1 To OssNumLines(cS, cH)
                        If OssRRE(cS, cH, cR, cL) <> "" Then
                            Return True
                        End If
                    Next cL
                Next cR
            Next cH
            Return False
        End Function
        ''' <summary>
        ''' Closed when no heat of the semi-final is NotOpenedYet or Active; without a semi-final it
        ''' returns False, while a semi-final with no heats returns True.
        ''' </summary>
        Public Shared Function SemiFinalClosed() As Boolean
            If NumSemiFinals = 0 Then Return False
            Dim cS As Integer = NumSessions + 1
            Dim cH As Integer
            For cH = 1 To OssNumHeats(cS)
                If OssHS(cS, cH) = HeatStatus.NotOpenedYet _
                Or OssHS(cS, cH) = HeatStatus.Active Then Return False
            Next cH
            Return True
        End Function

        ' Heats and Racing
        Public Shared Function HeatHasNoPoints(ByVal cS As Integer, ByVal cH As Integer) As Boolean
            ' True when no race result on any line is entered; in totals-only mode the per-line
            ' totals must be empty as well.
            Dim cR As Integer
            Dim cL As Integer
            For cR = 1 To OsxNumRaces(cS, cH)
                For cL = 1 To OssNumLines(cS, cH)
                    If OssRRE(cS, cH, cR, cL) <> "" Then Return False
                Next cL
            Next cR
            ' In totals-only mode the points are the totals entered for each line.
            If TotalsOnly Then
                For cL = 1 To OssNumLines(cS, cH)
                    If OssTRRE(cS, cH, cL) <> "" Then Return False
                Next cL
            End If
            Return True
        End Function
        Public Shared Function HeatHasSomePoints(ByVal cS As Integer, ByVal cH As Integer) As Boolean
            ' True only for a partly filled heat, with at least one empty and at least one entered
            ' OssRRE. A heat with all results or none, or with zero races or lines, gives False;
            ' totals are not considered.
            Dim foundNotDone As Boolean = False
            Dim foundDone As Boolean = False
            Dim cR As Integer
            Dim cL As Integer
            For cR = 1 To OsxNumRaces(cS, cH)
                For cL = 1 To OssNumLines(cS, cH)
                    If OssRRE(cS, cH, cR, cL) = "" Then foundNotDone = True
                    If OssRRE(cS, cH, cR, cL) <> "" Then foundDone = True
                Next cL
            Next cR
            If foundNotDone = True And foundDone = True Then Return True
            Return False
        End Function
        Public Shared Function HeatHasAllPoints(ByVal cS As Integer, ByVal cH As Integer) As Boolean
            ' False at the first empty result; a heat with no races or no lines returns True.
            Dim cR As Integer
            Dim cL As Integer
            For cR = 1 To OsxNumRaces(cS, cH)
                For cL = 1 To OssNumLines(cS, cH)
                    If OssRRE(cS, cH, cR, cL) = "" Then Return False
                Next cL
            Next cR
            Return True
        End Function
        Public Shared Function RaceStatusVerified() As Boolean
            ' Cross-checks race status against entered results over every stage from 1 to
            ' NumSessions + NumSemiFinals + NumFinals: a Closed race must have every line filled
            ' (code 1), a NotOpenedYet race must have none (code 2), and Open races may hold any
            ' mix.
            Dim error_Code As Integer = 0
            Dim cS As Integer
            Dim cH As Integer
            Dim cR As Integer
            Dim cL As Integer

            For cS = 1 To Comp.NumSessions + NumSemiFinals + NumFinals
                For cH = 1 To Comp.OssNumHeats(cS)
                    For cR = 1 To Comp.OsxNumRaces(cS, cH)
                        Select Case OssRS(cS, cH, cR)
                            Case RaceStatus.Open

                            Case RaceStatus.Closed
                                'Check if closed races have RRE not populated
                                For cL = 1 To Comp.OssNumLines(cS, cH)
                                    If Comp.OssRRE(cS, cH, cR, cL) = "" Then
                                        ' error_Code holds the last mismatch found, so a later
                                        ' code 2 overwrites an earlier code 1 and the reverse; the
                                        ' scan always runs to the end.
                                        error_Code = 1
                                    End If
                                Next cL
                            Case RaceStatus.NotOpenedYet
                                'Check if not opened races have RRE populated
                                For cL = 1 To Comp.OssNumLines(cS, cH)
                                    If Comp.OssRRE(cS, cH, cR, cL) <> "" Then
                                        error_Code = 2
                                    End If
                                Next cL
                            Case Else
                                MsgBox("Internal Error in RaceStatusVerified.")
                        End Select
                    Next cR
                Next cH
            Next cS
            ' The message appears only when tpAutoTest is set; otherwise callers see only the
            ' False result.
            If tpAutoTest Then
                If error_Code > 0 Then
                    MsgBox("Race Status (comp.OssRS) is out of sync. " &
                    "(Error Code = " & error_Code & " ).", MsgBoxStyle.Critical,
                    "RaceStatus is corrupt")
                End If
            End If
            If error_Code = 0 Then Return True
            Return False
        End Function
        Public Shared Function HeatOpenStatus(ByVal cS As Integer, ByVal cH As Integer) As String
            ' For an Active heat returns "OpenStarted" at the first entered result, else
            ' "OpenNotStarted"; any other heat status gives "N/A". Unlike SessionStatus, totals
            ' are not read here.
            Dim cR As Integer
            Dim cL As Integer
            If OssHS(cS, cH) = HeatStatus.Active Then
                For cR = 1 To OsxNumRaces(cS, cH)
                    For cL = 1 To OssNumLines(cS, cH)
                        If OssRRE(cS, cH, cR, cL) <> "" Then
                            Return "OpenStarted"
                        End If
                    Next cL
                Next cR
                Return "OpenNotStarted"
            End If
            Return "N/A"
        End Function


#End Region ' SESSIONS, SEMIFINALS AND FINALS

    End Class

End Module
