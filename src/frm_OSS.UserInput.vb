' Writes the competition's session, heat, race, line and score data from M3b.Comp into a flat JSON
' file when tpAutoTest is set. The same class also handles user actions on the results form:
' showing the latest complete race, moving focus to the next empty entry box, hiding sum boxes,
' and copying the tie-break arrays into M3b.Comp. CreateJSON builds each value as a comma-joined
' string under a key made of a letter and session, heat, race or line numbers, and NumExtraColumns
' and NamesExtraColumns describe the score columns of each heat. ViewResults and PosFirstFree both
' read CurrentlyDisplayedSession, CurrentlyDisplayedHeat and the tbox_RRE grid, and ViewResults
' ends by calling PosFirstFree. The Registrate helpers move focus off the box being typed in.
Option Explicit On

Imports System.IO
Imports ZalvaRel.M14

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

#Region "Global Variables for Partial Class OSS"

    ''' <summary>
    ''' Flipped by btn_ToggleSums_Click; True means DoHideSums has hidden the tbox_RRS boxes of the
    ''' displayed heat.
    ''' </summary>
    Dim HideSums As Boolean
    ''' <summary>
    ''' Filled by ReCreateFinalLetters with letters in reverse heat order, so with three heats index
    ''' 1 holds "C" and index 3 holds "A".
    ''' </summary>
    Dim FinalLetterR() As String

    ' Tie Break data

    ' Dynamic panels:				Session.Heema.Line.Panel

    ' Dynamic Labels:				Typically Session.Heat.Line  or Session.Heat only
    Dim lbl_HeatHeading1 As Label
    ''' <summary>
    ''' Focus target for PosFirstFree when the open race has no empty entry box left, or no race is
    ''' open.
    ''' </summary>
    Dim lbl_HS As Label

    ' Dynamic TextBox:

#End Region

#Region "Create JSON File"

    ''' <summary>
    ''' Does nothing unless tpAutoTest is set. With IncludePoints False it writes scoresheets2.json
    ''' with counts, heat and race names and unit names. With True it writes detailedresults2.json,
    ''' which adds column counts, column names, finished places and totals. Every value is written
    ''' as a quoted string, numbers included, and list values are joined by commas inside that one
    ''' string.
    ''' </summary>
    Private Sub CreateJSON(ByVal IncludePoints As Boolean)
        If Not tpAutoTest Then Exit Sub

        Dim qt As String = Chr(34)  '  "

        Dim cma As String = Chr(44)  ' ,

        Dim S As Integer
        Dim H As Integer
        Dim L As Integer
        Dim R As Integer
        Dim IsLastLine As Boolean
        Dim HeatIndex As String
        Dim LineIndex As String
        Dim RaceIndex As String
        Dim aLine As String
        Dim OH As Integer

        ' OH counts sessions, semifinals and finals together, so S runs 1 to OH through all of
        ' them as one sequence in every loop below.
        OH = M3b.Comp.NumSessions + M3b.Comp.NumSemiFinals + M3b.Comp.NumFinals

        Dim fname As String
        If Not IncludePoints Then
            fname = "scoresheets2.json"
        Else
            fname = "detailedresults2.json"
        End If

        ' The file is overwritten on each run. StreamWriter does not create missing folders, so
        ' the target folder must already exist. Using closes the file even if a write throws.
        Using writer As New StreamWriter("D:\Testing\Temp\JSON2\" & fname)
            writer.WriteLine("{")
            ' Every entry line ends with a comma except the very last one, because JSON allows no
            ' trailing comma. IsLastLine decides that for the final T or S line.
            writer.WriteLine(qt & "NS" & qt & " : " & qt & OH & qt & cma)

            ' Number of Sessions 1: Number(S)
            ' Number of Sessions 2: NumHeats(S,1), NumHeats(S,2), ... NumHeats(S,NS), separated by a comma.
            aLine = CStr(M3b.Comp.OssNumHeats(1))
            ' The first value seeds aLine without a leading comma, so the loop starts at 2. For
            ' example, OH = 3 with heat counts 2, 1 and 4 gives "2,1,4".
            For S = 2 To OH
                aLine = aLine & "," & CStr(M3b.Comp.OssNumHeats(S))
            Next S
            writer.WriteLine(qt & "NH" & qt & " : " & qt & aLine & qt & cma)

            ' Number of Races:
            ' Number of Races 1: NumRaces(Session, Heat) - There will be matrix with one entery per session-heat.
            ' Number of Races 2: Separate by comma. Sorted with S first, then H.

            aLine = M3b.Comp.OsxNumRaces(1, 1)
            ' Session 1, heat 1 is skipped because it seeded aLine. Order is session first, then
            ' heat: S1H1, S1H2, S2H1 and so on.
            For S = 1 To OH
                For H = 1 To M3b.Comp.OssNumHeats(S)
                    If S = 1 And H = 1 Then
                    Else
                        aLine = aLine & "," & M3b.Comp.OsxNumRaces(S, H)
                    End If
                Next H            ' HeatNum
            Next S                ' SessionNum
            writer.WriteLine(qt & "NR" & qt & " : " & qt & aLine & qt & cma)

            ' Number of Lines
            ' NumLines 1: A matrix with one entry per session-heat.
            ' NumLines 2: Separate by comma. Sorted with S first, then H.
            aLine = M3b.Comp.OssNumLines(1, 1)
            ' Same seeding and session-then-heat order as the NR list.
            For S = 1 To OH
                For H = 1 To M3b.Comp.OssNumHeats(S)
                    If S = 1 And H = 1 Then
                    Else
                        aLine = aLine & "," & M3b.Comp.OssNumLines(S, H)
                    End If
                Next H            ' HeatNum
            Next S                ' SessionNum
            writer.WriteLine(qt & "NL" & qt & " : " & qt & aLine & qt & cma)

            ' The NC list exists only in the detailed file; each value is the column count from
            ' NumExtraColumns.
            If IncludePoints Then
                ' Number of Extra Columns:
                ' One entry per session-heat, separated by a comma.
                aLine = NumExtraColumns(1, 1)
                For S = 1 To OH
                    For H = 1 To M3b.Comp.OssNumHeats(S)
                        If S = 1 And H = 1 Then
                        Else
                            aLine = aLine & "," & NumExtraColumns(S, H)
                        End If
                    Next H
                Next S
                writer.WriteLine(qt & "NC" & qt & " : " & qt & aLine & qt & cma)
            End If

            'Heat Name
            ' One line per session-heat
            For S = 1 To OH
                For H = 1 To M3b.Comp.OssNumHeats(S)
                    ' The heat number is zero-padded to two digits but the session number is not.
                    ' So S = 2, H = 3 gives key "H203", and S = 12, H = 3 gives "H1203".
                    If H < 10 Then
                        HeatIndex = "0" & H
                    Else
                        HeatIndex = CStr(H)
                    End If
                    aLine = M3b.Comp.HeatDesc(S, H, M3b.Comp.OssNumHeats(S), True, True, True, False)
                    writer.WriteLine(qt & "H" & S & HeatIndex & qt & " : " & qt & aLine & qt & cma)
                Next H            'H
            Next S               ' S

            'Race Name
            ' One line per race.
            For S = 1 To OH
                For H = 1 To M3b.Comp.OssNumHeats(S)
                    If H < 10 Then
                        HeatIndex = "0" & H
                    Else
                        HeatIndex = CStr(H)
                    End If
                    ' Race keys add a two-digit race number: S = 1, H = 2, R = 5 gives "R10205".
                    For R = 1 To M3b.Comp.OsxNumRaces(S, H)
                        If R < 10 Then
                            RaceIndex = "0" & R
                        Else
                            RaceIndex = CStr(R)
                        End If
                        writer.WriteLine(qt & "R" & S & HeatIndex & RaceIndex & qt & " : " & qt & M3b.Comp.OsxRaces(S, H, R) & qt & cma)
                    Next R
                Next H      ' Iterates heats
            Next S             ' Iterates Sessions

            ' Column names: Special rows
            '------------------------
            ' One line per session-heat
            If IncludePoints Then
                For S = 1 To OH
                    For H = 1 To M3b.Comp.OssNumHeats(S)
                        If H < 10 Then
                            HeatIndex = "0" & H
                        Else
                            HeatIndex = CStr(H)
                        End If
                        ' The value lists the score columns of that heat in the order the S lines
                        ' below write them, for example "PP,Tot,CF".
                        writer.WriteLine(qt & "C" & S & HeatIndex & qt & " : " & qt & NamesExtraColumns(S, H) & qt & cma)

                    Next H      ' Iterates heats
                Next S             ' Iterates Sessions
            End If

            ' Number of Units and Their Name
            ' ------------------------------
            For S = 1 To OH
                For H = 1 To M3b.Comp.OssNumHeats(S)
                    If H < 10 Then
                        HeatIndex = "0" & H
                    Else
                        HeatIndex = CStr(H)
                    End If
                    For L = 1 To M3b.Comp.OssNumLines(S, H)
                        If L < 10 Then
                            LineIndex = "0" & L
                        Else
                            LineIndex = CStr(L)
                        End If
                        ' Only the final line of the last heat of the last session counts as last.
                        ' In the scoresheet file the T lines close the object, so that line gets
                        ' no comma. In the detailed file the P and S lines follow, so every T line
                        ' keeps its comma.
                        If S = OH And H = M3b.Comp.OssNumHeats(S) And L = M3b.Comp.OssNumLines(S, H) Then
                            IsLastLine = True
                        Else
                            IsLastLine = False
                        End If
                        aLine = qt & "T" & S & HeatIndex & LineIndex & qt & " : " & qt & M3b.Comp.OssUnitName(S, H, L) & qt
                        If Not IncludePoints Then
                            If Not IsLastLine Then aLine = aLine & cma
                        Else
                            aLine = aLine & cma
                        End If
                        writer.WriteLine(aLine)
                    Next L   'line
                Next H      ' Iterates heats
            Next S             ' Iterates Sessions

            ' Race Results: Finished Places: One line per session-heat
            '---------------------------------------------------------
            ' Number of entires: MxN  ( M=#races,    N=#Lines)
            ' Iteration:  Line fast,,race slow
            '   Table with one entry per race-line combination
            If IncludePoints Then
                For S = 1 To OH
                    For H = 1 To M3b.Comp.OssNumHeats(S)
                        If H < 10 Then
                            HeatIndex = "0" & H
                        Else
                            HeatIndex = CStr(H)
                        End If
                        aLine = M3b.Comp.OssRRE(S, H, 1, 1)
                        For R = 1 To M3b.Comp.OsxNumRaces(S, H)
                            For L = 1 To M3b.Comp.OssNumLines(S, H)
                                If R = 1 And L = 1 Then
                                Else
                                    aLine = aLine & "," & M3b.Comp.OssRRE(S, H, R, L)
                                End If
                            Next L
                        Next R
                        writer.WriteLine(qt & "P" & S & HeatIndex & qt & " : " & qt & aLine & qt & cma)
                    Next H      ' Iterates heats
                Next S             ' Iterates sessions
            End If

            ' Total Scores: One line per session-heat (point values)
            '-------------------------------------------------------
            If IncludePoints Then
                For S = 1 To OH
                    For H = 1 To M3b.Comp.OssNumHeats(S)
                        If H < 10 Then
                            HeatIndex = "0" & H
                        Else
                            HeatIndex = CStr(H)
                        End If

                        ' Values are grouped by column, then by line: all PP values, then all
                        ' totals, then CF, then GT, matching NamesExtraColumns. With 2 lines and
                        ' PP on, the list reads pp1, pp2, t1, t2.
                        aLine = ""
                        If M3b.Comp.OssUsePP(S, H) Then
                            For L = 1 To M3b.Comp.OssNumLines(S, H)
                                aLine = aLine & M3b.Comp.OssPP(S, H, L) & ","
                            Next L
                        End If
                        For L = 1 To M3b.Comp.OssNumLines(S, H)
                            aLine = aLine & M3b.Comp.OssTotal(S, H, L) & ","
                        Next L
                        If M3b.Comp.hasCF(S) Then
                            For L = 1 To M3b.Comp.OssNumLines(S, H)
                                aLine = aLine & M3b.Comp.OssCF(S, H, L) & ","
                            Next L
                        End If
                        If M3b.Comp.hasGT(S) Then
                            For L = 1 To M3b.Comp.OssNumLines(S, H)
                                aLine = aLine & M3b.Comp.OssGT(S, H, L) & ","
                            Next L
                        End If
                        ' Removes the comma that trails every appended value.
                        aLine = Strings.Left(aLine, Len(aLine) - 1)

                        aLine = qt & "S" & S & HeatIndex & qt & " : " & qt & aLine & qt
                        ' Only the S line of the last heat of the last session closes the object,
                        ' so it alone is written without a comma.
                        If S = OH And H = M3b.Comp.OssNumHeats(S) Then
                            IsLastLine = True
                        Else
                            IsLastLine = False
                        End If
                        If Not IsLastLine Then aLine = aLine & cma
                        writer.WriteLine(aLine)

                    Next H
                Next S
            End If

            writer.WriteLine("}")

    End Using


    End Sub

    ''' <summary>
    ''' Counts the score columns of one heat. Tot is always counted, and PP, CF and GT add one each
    ''' when present, so PP plus CF gives "3". It must agree with NamesExtraColumns and with the
    ''' S-line values.
    ''' </summary>
    Private Function NumExtraColumns(ByVal cS As Integer, ByVal cH As Integer) As String
        Dim NumExtras As Integer = 1    '  Tot is always 1
        If M3b.Comp.hasCF(cS) Then NumExtras += 1
        If M3b.Comp.hasGT(cS) Then NumExtras += 1
        If M3b.Comp.OssUsePP(cS, cH) Then NumExtras += 1
        Return CStr(NumExtras)
    End Function

    ''' <summary>
    ''' Builds the order PP, Tot, CF, GT, which is the order CreateJSON writes the values of each S
    ''' line.
    ''' </summary>
    Private Function NamesExtraColumns(ByVal cS As Integer, ByVal cH As Integer) As String
        Dim s As String = ""
        If M3b.Comp.OssUsePP(cS, cH) Then s = "PP,"
        s = s & "Tot"
        If M3b.Comp.hasCF(cS) Then s = s & ",CF"
        If M3b.Comp.hasGT(cS) Then s = s & ",GT"
        Return s
    End Function

    Private Function PointsExtraColumns(ByVal cS As Integer, ByVal cH As Integer, ByVal cC As Integer, ByVal cL As Integer) As String

    End Function

#End Region


    Private Sub Handler_btn_ViewResults_Click(ByVal Sender As Object, e As EventArgs)
        ViewResults()
    End Sub

    ''' <summary>
    ''' For the displayed heat, finds the last race whose entry boxes are all filled and shows that
    ''' race's marks and the current totals in frm_Pres as a modal dialog. Afterwards focus goes
    ''' back to the first empty box.
    ''' </summary>
    Private Sub ViewResults()
        Dim frmDR As frm_Pres
        Dim nr As Integer
        Dim r As Integer
        Dim L As Integer
        Dim RaceDataError As Boolean
        Dim RaceMarks() As Double
        Dim UN() As String
        Dim TotalMarks() As Double
        Dim sessionNum As Integer
        Dim HeatNum As Integer
        Dim RaceHeading As String
        Dim NumRaces As Integer
        Dim NumLines As Integer

        sessionNum = CurrentlyDisplayedSession
        HeatNum = CurrentlyDisplayedHeat

        NumRaces = M3b.Comp.OsxNumRaces(sessionNum, HeatNum)
        NumLines = M3b.Comp.OssNumLines(sessionNum, HeatNum)
        RaceDataError = False
        ' The arrays get upper bound NumLines because lines are 1-based; index 0 is left unused.
        ReDim UN(NumLines)
        ReDim TotalMarks(NumLines)
        ReDim RaceMarks(NumLines)
        For L = 1 To NumLines
            UN(L) = M3b.Comp.OssUnitName(sessionNum, HeatNum, L)
        Next L

        ' Find the last race that has all results entered.
        For r = 1 To NumRaces
            ' nr holds the candidate race. The first empty box sets it to the race before and ends
            ' both loops. With races 1 and 2 complete and an empty box in race 3, nr becomes 2; if
            ' every box is filled, nr ends as NumRaces.
            nr = r
            For L = 1 To NumLines
                If tbox_RRE(r, L).Text = "" Then
                    RaceDataError = True
                    nr = r - 1
                End If
                If RaceDataError Then Exit For
            Next L
            If RaceDataError Then Exit For
        Next r

        ' nr is 0 when race 1 already has an empty box, or when the heat has no races and the loop
        ' never runs.
        If nr = 0 Then
            MsgBox("No races to view.")
            Exit Sub
        End If


        For L = 1 To NumLines
            RaceMarks(L) = Text2Double(tbox_RRE(nr, L).Text)
        Next L

        For L = 1 To NumLines
            ' Second-final sessions take totals from the tbox_GT boxes; all other session types
            ' use tbox_Totals.
            If M3b.Comp.isSessionType(sessionNum) <> M14.SessionType.F2 Then
                TotalMarks(L) = Text2Double(tbox_Totals(L).Text)
            Else
                TotalMarks(L) = Text2Double(tbox_GT(L).Text)
            End If
        Next L

        ' Regular sessions and semifinals name the session and heat number, while the three final
        ' types use the heat's letter from FinalLetter.
        Select Case M3b.Comp.isSessionType(sessionNum)
            Case M14.SessionType.S1, M14.SessionType.S234
                RaceHeading = "Session " & sessionNum & ", Heat " & HeatNum & ", Race " & nr
            Case M14.SessionType.SF
                RaceHeading = "SemiFinal " & sessionNum & ", Heat " & HeatNum & ", Race " & nr
            Case M14.SessionType.FS
                RaceHeading = FinalLetter(HeatNum) & " Final, Race " & nr
            Case M14.SessionType.F1
                RaceHeading = "First " & FinalLetter(HeatNum) & " Final, Race " & nr
            Case M14.SessionType.F2
                RaceHeading = "Second " & FinalLetter(HeatNum) & " Final, Race " & nr
        End Select

        Dim pos(NumLines) As String
        Dim Times(NumLines) As Double
        ' ShowDialog blocks until frm_Pres is closed, so PosFirstFree runs only afterwards.
        frmDR = New frm_Pres(RaceHeading, UN, RaceMarks, TotalMarks, NumLines)
        frmDR.ShowDialog()
        PosFirstFree()

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(FindButtonWidth(btn_PrintFinals1))
    End Sub

    Private Sub frm_SS_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        ' The race names are painted on the panel beside the boxes, so they are painted again where
        ' the scrolled boxes are now.
        pnl_FormDataInfo.Invalidate()
    End Sub

    Private Sub frm_SS_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The wheel scrolls the panel without a Scroll event.
        pnl_FormDataInfo.Invalidate()
    End Sub

    Private Sub btn_WriteSStoWord_Click(sender As Object, e As EventArgs)

    End Sub


    Private Sub RegistrateUserInput()
        ' As for penalty points: the cursor leaves the box typed in, and an entry box that is still
        ' open gets it back at the end of its text (setting Text moved the caret to the start).
        Dim pBox As TextBox = TryCast(ActiveControl, TextBox)
        ' pBox is read before this focus move because ActiveControl becomes the label afterwards.
        ' Read-only boxes are left without focus.
        lbl_HeatHeading1.Focus()
        If pBox IsNot Nothing AndAlso Not pBox.ReadOnly Then
            pBox.Focus()
            ' For texts of up to nine characters this puts the caret at the end, since a larger
            ' start is limited to the text length. Longer texts get the caret after the ninth
            ' character.
            pBox.SelectionStart = 9
        End If
    End Sub
    Private Sub RegistratePanelAutoInput(ByVal S As Integer, ByVal H As Integer)

    End Sub

    ''' <summary>
    ''' Race and line arguments are not needed; the work is the same as in RegistrateUserInput.
    ''' </summary>
    Private Sub RegistrateOSSPanelUserInput(ByVal R As Integer, ByVal L As Integer)
        RegistrateUserInput()
    End Sub
    ''' <summary>
    ''' Only moves focus to the heading label. Unlike RegistrateUserInput, it does not give focus
    ''' back to the box.
    ''' </summary>
    Private Sub RegistrateUserInputPP(ByVal S As Integer, ByVal H As Integer, ByVal L As Integer)
        lbl_HeatHeading1.Focus()
    End Sub
    ''' <summary>
    ''' Moves focus onto the tie-break panel with index xPanel.
    ''' </summary>
    Private Sub RegistrateTBUserInput(ByVal xPanel As Integer)
        pnl_TB(xPanel).Focus()
    End Sub

    Private Sub RegistrateTBeFUserInput()
        lbl_HeatHeading1.Focus()
    End Sub

    ''' <summary>
    ''' tmpNumHeats is used as a session index into OssNumHeats. Letters start at code 65, "A".
    ''' FinalLetter runs in heat order and FinalLetterR the reverse: with 4 heats, FinalLetter(1) is
    ''' "A" and FinalLetterR(1) is "D".
    ''' </summary>
    Private Sub ReCreateFinalLetters(ByVal tmpNumHeats As Integer)
        Dim asciiStartFinal As Integer
        Dim hc As Integer
        asciiStartFinal = 65
        ReDim FinalLetter(M3b.Comp.OssNumHeats(tmpNumHeats))
        ReDim FinalLetterR(M3b.Comp.OssNumHeats(tmpNumHeats))
        For hc = 1 To M3b.Comp.OssNumHeats(tmpNumHeats)
            FinalLetter(hc) = Chr(asciiStartFinal)
            asciiStartFinal = asciiStartFinal + 1
        Next hc

        asciiStartFinal = 65
        For hc = M3b.Comp.OssNumHeats(tmpNumHeats) To 1 Step -1
            FinalLetterR(hc) = Chr(asciiStartFinal)
            asciiStartFinal = asciiStartFinal + 1
        Next hc
    End Sub

    Private Function DataOK() As Boolean
        Dim OK_FormHasMandentoryData As Boolean
        OK_FormHasMandentoryData = True
        M3b.Comp.FormHasMandentoryData(1, 5) = OK_FormHasMandentoryData
        Return OK_FormHasMandentoryData
    End Function

    ''' <summary>
    ''' Copies tie breaks 1 and 2 from the form's TB_ arrays into M3b.Comp. The Exists flag is
    ''' always copied; status, groups and members only when that tie break exists. Stored entries
    ''' are cleared by name before the loops refill them group by group and member by member.
    ''' </summary>
    Sub WriteTB1TB2ToClass()
        Dim G As Integer
        Dim M As Integer

        M3b.Comp.TB1_Exists = TB_Exists(1)
        If TB_Exists(1) Then
            M3b.Comp.TB1_Status = TB_Status(1)
            M3b.Comp.TB1_NumGroups = TB_NumGroups(1)
            M3b.Comp.ClearDict("TB1_NumTPIinGroups")
            M3b.Comp.ClearDict("TB1_GroupDescription")
            M3b.Comp.ClearDict("TB1_StartLowestFinal")
            M3b.Comp.ClearDict("TB1_Processed")

            M3b.Comp.ClearDict("TB1_Pos")
            M3b.Comp.ClearDict("TB1_UnitID")

            For G = 1 To TB_NumGroups(1)
                M3b.Comp.TB1_NumTPIinGroups(G) = TB_NumTPIinGroups(1, G)
                M3b.Comp.TB1_GroupDescription(G) = TB_GroupDescription(1, G)
                M3b.Comp.TB1_StartLowestFinal(G) = TB_StartLowestFinal(1, G)
                M3b.Comp.TB1_Processed(G) = TB_Processed(1, G)

                For M = 1 To TB_NumTPIinGroups(1, G)
                    M3b.Comp.TB1_Pos(G, M) = TB_Pos(1, G, M)
                    M3b.Comp.TB1_UnitID(G, M) = TB_UnitID(1, G, M)
                Next M
            Next G
        End If


        ' Same steps as tie break 1, using index 2 of the form arrays and the TB2_ members.
        M3b.Comp.TB2_Exists = TB_Exists(2)
        If TB_Exists(2) Then

            M3b.Comp.TB2_Status = TB_Status(2)
            M3b.Comp.TB2_NumGroups = TB_NumGroups(2)
            M3b.Comp.ClearDict("TB2_NumTPIinGroups")
            M3b.Comp.ClearDict("TB2_GroupDescription")
            M3b.Comp.ClearDict("TB2_StartLowestFinal")
            M3b.Comp.ClearDict("TB2_Processed")

            M3b.Comp.ClearDict("TB2_Pos")
            M3b.Comp.ClearDict("TB2_UnitID")
            For G = 1 To TB_NumGroups(2)
                M3b.Comp.TB2_NumTPIinGroups(G) = TB_NumTPIinGroups(2, G)
                M3b.Comp.TB2_GroupDescription(G) = TB_GroupDescription(2, G)
                M3b.Comp.TB2_StartLowestFinal(G) = TB_StartLowestFinal(2, G)
                M3b.Comp.TB2_Processed(G) = TB_Processed(2, G)

                For M = 1 To TB_NumTPIinGroups(2, G)
                    M3b.Comp.TB2_Pos(G, M) = TB_Pos(2, G, M)
                    M3b.Comp.TB2_UnitID(G, M) = TB_UnitID(2, G, M)
                Next M
            Next G
        End If
    End Sub

    Private Sub frm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        SetThisFormToNothing(5)
    End Sub

    Private Sub FindSessionResultsOLD(ByVal S As Integer)
        MsgBox("Do Not Use")
    End Sub

    Private Sub PopulateTPIFinalNamesOLD(ByVal FirstTime As Boolean)
        MsgBox("do not use")
    End Sub

    Private Sub AddUnsortedTBInfo()
        MsgBox("Trenger vi denne?")

    End Sub

    Private Sub CloseTieBreakPanel()
        MsgBox("Not to be used?")

    End Sub

    ''' <summary>
    ''' Switching between the two buttons fires CheckedChanged on both, one unchecking. Only the
    ''' checked one sets SFPopMethod, but the comp file is written once per event.
    ''' </summary>
    Private Sub rbtn_SFDraw_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtn_SFDraw.CheckedChanged
        If rbtn_SFDraw.Checked Then
            M3b.Comp.SFPopMethod = SFPopulationMethod.Draw
        End If
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub rbtn_SFSeeding_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtn_SFSeeding.CheckedChanged
        If rbtn_SFSeeding.Checked Then
            M3b.Comp.SFPopMethod = SFPopulationMethod.Seeding
        End If
        WriteCompFile(sp_CompFileName)
    End Sub


    Private Sub Handler_btn_TestFill1Race_Click_Prod(ByVal Sender As Object, ByVal e As EventArgs)
        '   Past - Do NOT use any more
    End Sub

    ''' <summary>
    ''' Puts focus on the first empty entry box of the open race that OpenRaceNum2 returns for the
    ''' displayed heat. This happens only while the heat is Active; if no box is empty or no race is
    ''' open, focus goes to lbl_HS. In TotalsOnly mode it scans the tbox_TRRE boxes instead, and
    ''' focus stays unchanged when none is empty.
    ''' </summary>
    Private Sub PosFirstFree()
        Dim ix As Integer
        Dim sessionNum As Integer
        Dim HeatNum As Integer
        Dim l As Integer
        Dim DoneIt As Boolean
        sessionNum = CurrentlyDisplayedSession
        HeatNum = CurrentlyDisplayedHeat
        DoneIt = False
        ix = OpenRaceNum2(sessionNum, HeatNum)
        If Not M3b.Comp.TotalsOnly Then
            If M3b.Comp.OssHS(sessionNum, HeatNum) = HeatStatus.Active Then
                If ix > 0 Then
                    For l = 1 To M3b.Comp.OssNumLines(sessionNum, HeatNum)
                        If tbox_RRE(ix, l).Text = "" Then
                            tbox_RRE(ix, l).Focus()
                            DoneIt = True
                            Exit For
                        End If
                    Next l
                    If Not DoneIt Then
                        lbl_HS.Focus()
                    End If
                Else
                    lbl_HS.Focus()
                End If
            End If
        Else
            For l = 1 To M3b.Comp.OssNumLines(sessionNum, HeatNum)
                If tbox_TRRE(l).Text = "" Then
                    tbox_TRRE(l).Focus()
                    DoneIt = True
                    Exit For
                End If
            Next l
        End If
    End Sub

#Region "Hide and Show All Results"
    ''' <summary>
    ''' Each click flips HideSums. Hiding acts directly on the boxes, while showing reloads the
    ''' heat, and only when a session is displayed.
    ''' </summary>
    Private Sub btn_ToggleSums_Click(sender As Object, e As EventArgs) Handles btn_ToggleSums.Click
        If HideSums = True Then
            HideSums = False
        Else
            HideSums = True
        End If
        If HideSums Then
            DoHideSums()
        ElseIf CurrentlyDisplayedSession > 0 Then
            ' Reloading the heat shows its sum boxes again.
            LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        End If
    End Sub

    ''' <summary>
    ''' Hides the tbox_RRS box of every race and line of the displayed heat. Nothing here shows them
    ''' again; that happens through LoadHeat.
    ''' </summary>
    Private Sub DoHideSums()
        Dim sessionNum As Integer
        Dim HeatNum As Integer
        Dim r As Integer
        Dim L As Integer
        sessionNum = CurrentlyDisplayedSession
        HeatNum = CurrentlyDisplayedHeat
        For r = 1 To M3b.Comp.OsxNumRaces(sessionNum, HeatNum)
            For L = 1 To M3b.Comp.OssNumLines(sessionNum, HeatNum)
                tbox_RRS(r, L).Visible = False
            Next L
        Next r
    End Sub
#End Region




End Class
