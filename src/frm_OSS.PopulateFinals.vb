' Fills final, semi-final and B-final draws from ranked results, seeds the next session's heats,
' and provides helpers that reset custom team IDs and dump one heat to a text file. Ranked unit
' lists (SesPreResUnitID, SesSeedingUnitID) and the tie-break tables (TB_Exists, TB_UnitID,
' TB_NumTPIinGroups, TB_Processed) are read, and results are written into the draw and per-heat
' arrays of the shared Comp object. On paths that change data, every method saves with
' WriteCompFile(sp_CompFileName) at the end, and the draw-filling ones call UploadLiveStream1 just
' before. PopulateTPIFinalNames5 puts "uTB" placeholders where tie-breaks are still open, and
' PopulateTPIFinalNames6 rewrites draw positions from the ranking once a tie-break group is
' settled.
Option Strict On
Option Explicit On
Imports System.IO
Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Number of tie-break groups per tie-break index, the same first index used with TB_Exists,
    ''' TB_NumTPIinGroups and TB_UnitID.
    ''' </summary>
    Dim TB_NumGroups() As Integer
    ''' <summary>
    ''' Team ID type radio buttons, used 1-based; ResetCustomTPIIDs checks element 1.
    ''' </summary>
    Private rbtn_TeamID1() As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Fills the final draw in ranking order after the sessions or the first semi-final end. Each
    ''' CallType branch sets which session's ranking to read (PreResFT), which tie-break index to
    ''' check (LastSemi), which final heats to write (StartFH to EndFH) and the rank to start at
    ''' (SemiStartCol).
    ''' </summary>
    Private Sub PopulateTPIFinalNames5(ByVal CallType As String)
        Dim FH As Integer
        Dim TBPanel As Integer = 0
        ' 1-based list of unit IDs in final-draw order; slot 0 is never read.
        Dim TpiInFinal(Comp.OssNumTPI(1)) As String
        Dim EndFH As Integer
        Dim EndSemi As Integer
        Dim LastSemi As Integer
        Dim LastTPINum As Integer
        Dim TpiNum As Integer
        Dim n As Integer
        Dim TBGroup As Integer
        Dim PreResFT As Integer
        Dim Q As Integer
        Dim SemiStartCol As Integer
        Dim StartFH As Integer
        Dim StartSemi As Integer
        ' Any other CallType leaves the draw unchanged; the message shows only under auto-test.
        If CallType <> "SessionsEnded" And CallType <> "SemiFinalEnded" Then
            If tpAutoTest Then
                MsgBox("Invalied call to Sub PopulateTPIFinalNames5!")
            End If
            Exit Sub
        End If
        'Compensate for special cases first'
        If CallType = "SessionsEnded" Then
            ' No semi-finals: every final heat is filled from rank 1 of the last session.
            If Comp.NumSemiFinals = 0 Then
                PreResFT = Comp.LastSession
                LastSemi = 2
                StartSemi = 2
                EndSemi = 2
                StartFH = 1
                EndFH = Comp.OssNumHeats(Comp.FirstFinal)
                SemiStartCol = 1
            ElseIf Comp.NumSemiFinals = 1 Then 'Current code can handle only 1 LTB'
                If Not Comp.LowerFinals Then
                    Exit Sub
                End If
                If Comp.LowerFinals Then
                    PreResFT = Comp.LastSession
                    LastSemi = 1
                    StartSemi = 1
                    EndSemi = 2
                    StartFH = 3
                    EndFH = Comp.OssNumHeats(Comp.FirstFinal)
                    ' Heats 1 and 2 are skipped, so ranks resume after their lines: with 6 lines
                    ' in each, heat 3 starts at rank 13.
                    SemiStartCol = Comp.OssNumLines(Comp.FirstFinal, 1) + Comp.OssNumLines(Comp.FirstFinal, 2) + 1
                End If
            End If
        ElseIf CallType = "SemiFinalEnded" Then
            If Not Comp.LowerFinals Then
                PreResFT = Comp.FirstSemiFinal
                LastSemi = 2
                StartSemi = 2
                EndSemi = 2
                StartFH = 1
                EndFH = Comp.OssNumHeats(Comp.FirstFinal)
                SemiStartCol = 1
            ElseIf Comp.LowerFinals Then
                PreResFT = Comp.FirstSemiFinal
                LastSemi = 2
                StartSemi = 2
                EndSemi = 2
                StartFH = 1
                EndFH = 1
                SemiStartCol = 1
            End If
        End If
        LastTPINum = 0
        ' Flattens all final heats into one list taken straight from the ranking, so list position
        ' k holds rank k.
        For FH = 1 To Comp.OssNumHeats(Comp.FirstFinal)
            For n = 1 To Comp.OssNumLines(Comp.FirstFinal, FH)
                LastTPINum += 1
                TpiInFinal(LastTPINum) = SesPreResUnitID(PreResFT, LastTPINum)
            Next
        Next
        'Now finals have been TBD'
        'Now it is time to Change TpiInFinal to TB's, where it is the TB unitID. Only Update once.'
        If TB_Exists(LastSemi) Then
            For TpiNum = 1 To TpiInFinal.Length - 1
                For TBGroup = 1 To TB_NumGroups(LastSemi)
                    For Q = 1 To TB_NumTPIinGroups(LastSemi, TBGroup)
                        If TpiInFinal(TpiNum) = TB_UnitID(LastSemi, TBGroup, Q) Then
                            'The check with Not TB_Processed is there because TBs can be run twice'
                            If Not TB_Processed(LastSemi, TBGroup) Then
                                TpiInFinal(TpiNum) = "uTB"
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' SemiStartCol walks the ranked list across the selected heats, lane by lane, so the draw
        ' keeps rank order.
        For FH = StartFH To EndFH
            For n = 1 To Comp.OssNumLines(Comp.FirstFinal, FH)
                Comp.OssDraw(Comp.FirstFinal, FH, n) = TpiInFinal(SemiStartCol)
                ' With two finals the same units go into matching heat and lane positions of the
                ' last final.
                If Comp.NumFinals = 2 Then
                    Comp.OssDraw(Comp.LastFinal, FH, n) = TpiInFinal(SemiStartCol)
                End If
                SemiStartCol += 1
            Next
        Next
        Call UploadLiveStream1()
        Call WriteCompFile(sp_CompFileName)
        If Not tpAutoTest Then
            Dim TextA(4) As String
            TextA(0) = "Please Note: Semi-Finals must be opened manually."
            TextA(1) = "From this version of GamesPro, Semi-Finals can be run simultaneously."
            TextA(2) = "That is more than one Semi-Final can be open at any time."
            TextA(3) = "As a consequence of this the Semi-Finals must be opened manually in the sequence and number you intend to run them."
            TextA(4) = "Use the button labelled 'Open this Semi-Final' to open a Semi-Final."
            Dim f As New frm_GenMsg(TextA)
            f.ShowDialog()
            f.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Once a tie-break group is settled, rewrites the final draw from the ranking, starting at the
    ''' first ranked position whose GT or total equals that of the group's first unit and covering
    ''' as many positions as the group has units. Example: a group of 3 whose value first matches at
    ''' rank 5 writes ranks 5, 6 and 7 to the draw.
    ''' </summary>
    Private Sub PopulateTPIFinalNames6(ByVal xPanel As Integer, ByVal TBG As Integer)
        'TBG = TB Group, XPanel=1=TBB,XPanel=2=TBF'
        Dim Finished As Boolean
        Dim Finishing As Boolean
        Dim GT As String
        Dim hs As Integer
        Dim Lanes As Integer
        Dim LastTB_NumTPIinGroups As Integer
        Dim LaneXXXCount As Integer
        Dim LastSession As Integer
        Dim TwoFinals As Boolean
        Dim SemiStartCol As Integer
        Dim SessionWithTB As Integer
        ' Runs only when a second tie-break exists, or a first one with lower finals.
        If Not ((TB_Exists(1) And Comp.LowerFinals) Or TB_Exists(2)) Then Exit Sub
        If Comp.NumFinals = 2 Then TwoFinals = True
        Dim TBB_Processed As Boolean = TB_Processed(2, 1)
        If xPanel = 1 And Comp.LowerFinals Then
            ' Ranking to scan: the last session for xPanel 1 with lower finals, or the session
            ' after the semi-finals for xPanel 2; any other case leaves it at 0.
            SessionWithTB = Comp.NumSessions
        ElseIf xPanel = 2 Then 'xpanel=2'
            SessionWithTB = Comp.NumSessions + Comp.NumSemiFinals
        End If
        LastSession = 0 'Avoid VB compiler warning'
        If xPanel = 1 Then
            LastSession = Comp.NumSessions
        ElseIf xPanel = 2 Then
            LastSession = Comp.NumSessions + Comp.NumSemiFinals
        End If
        ' Target value of the tie-break group, taken from its first unit; the scan below compares
        ' every ranked unit to it.
        GT = Comp.OssGTorTotal(TB_UnitID(xPanel, TBG, 1), LastSession)
        LastTB_NumTPIinGroups = TB_NumTPIinGroups(xPanel, TBG)
        Finishing = False
        Finished = False
        LaneXXXCount = 0
        ' LaneXXXCount is the rank being looked at, advancing one per lane across all heats of the
        ' first final.
        For hs = 1 To Comp.OssNumHeats(Comp.FirstFinal)
            For Lanes = 1 To Comp.OssNumLines(Comp.FirstFinal, hs)
                LaneXXXCount += 1
                ' Only the first match starts the copy; after that Finishing blocks any further
                ' matching.
                If Not Finishing Then
                    ' Compared as numbers, so text that differs only in format still matches.
                    If CDbl(Comp.OssGTorTotal(SesPreResUnitID(SessionWithTB, LaneXXXCount), SessionWithTB)) = CDbl(GT) Then
                        ' With lower finals and xPanel 1, heats 1 and 2 keep their draw, but their
                        ' lanes still count towards the group size.
                        If Not (Comp.LowerFinals And xPanel = 1 And hs <= 2) Then
                            Comp.OssDraw(Comp.FirstFinal, hs, Lanes) = SesPreResUnitID(SessionWithTB, LaneXXXCount)
                            If TwoFinals = True Then Comp.OssDraw(Comp.LastFinal, hs, Lanes) = SesPreResUnitID(SessionWithTB, LaneXXXCount)
                        End If
                        ' Starts the count of copied units at 1 so the stop test below ends after
                        ' exactly LastTB_NumTPIinGroups units.
                        SemiStartCol = 1 'Vital line'
                        Finishing = True
                        Finished = True
                    End If
                Else
                    If Finished Then
                        'Set all Lanes moving into Finals'
                        SemiStartCol += 1
                        If Not (Comp.LowerFinals And xPanel = 1 And hs <= 2) Then
                            Comp.OssDraw(Comp.FirstFinal, hs, Lanes) = SesPreResUnitID(SessionWithTB, LaneXXXCount)
                            If TwoFinals = True Then Comp.OssDraw(Comp.LastFinal, hs, Lanes) = SesPreResUnitID(SessionWithTB, LaneXXXCount)
                        End If
                        'Test for Last TB TPI to move'
                        If SemiStartCol = LastTB_NumTPIinGroups Then
                            Finished = False
                        End If
                    End If
                End If
            Next
        Next
        Call UploadLiveStream1()
        Call WriteCompFile(sp_CompFileName)
        If Not tpAutoTest Then
            Dim TextA(4) As String
            TextA(0) = "Please Note: Finals must be opened manually."
            TextA(1) = "From this version of GamesPro, finals can be run in any sequence."
            TextA(2) = "As a consequence of this the finals must be opened manually in the sequence you intend to run them."
            TextA(3) = "Use the button labelled 'Open this Final' to open a final."
            TextA(4) = "Only one final can be opened at any time."
            Dim f As New frm_GenMsg(TextA)
            f.ShowDialog()
            f.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Seeds the given session's heats from the seeding order, or from the previous session's
    ''' ranking when tpTB0 is off.
    ''' </summary>
    Private Sub PopulateSeedingNextSession(ByVal SessionToPopulate As Integer)
        Dim PrevSession As Integer
        Dim hn As Integer
        Dim ln As Integer
        Dim ncs As Integer
        Dim ncs2 As Integer
        Dim One As Integer
        Dim R As Integer
        Dim SeedPos As Integer
        Dim DrawPos As Integer
        Dim Results(Comp.OssNumTPI(SessionToPopulate)) As String
        Dim Results2(Comp.OssNumTPI(SessionToPopulate)) As String
        'R will be the TPI counter'
        'The second question is whether Results output to spreadsheet is false, if it is false use label=TB0'
        If Comp.OssNumTPI(SessionToPopulate) < Comp.OssNumTPI(SessionToPopulate - 1) Then
            'Only the uTB teams going into final, ommiting  non uTB teams from results'
            One = 0
            ' Flattens the current draw of the session into Results, heat by heat.
            For hn = 1 To Comp.OssNumHeats(SessionToPopulate)
                For ln = 1 To Comp.OssNumLines(SessionToPopulate, hn)
                    One += 1
                    Results(One) = Comp.OssDraw(SessionToPopulate, hn, ln)
                Next
            Next
            One = 0
            ' Walking the seeding list in the outer loop keeps the seeding order in Results2.
            For SeedPos = 1 To Comp.OssNumTPI(SessionToPopulate - 1)
                For DrawPos = 1 To Comp.OssNumTPI(SessionToPopulate)
                    If SesSeedingUnitID(SeedPos) = Results(DrawPos) Then
                        One += 1
                        Results2(One) = SesSeedingUnitID(SeedPos)
                    End If
                Next
            Next
        Else 'OssNumTPI(SessionToPopulate>=OssNumTPI(SessionToPopulate - 1)'
            For SeedPos = 1 To Comp.OssNumTPI(SessionToPopulate)
                Results2(SeedPos) = SesSeedingUnitID(SeedPos)
            Next
        End If
        PrevSession = SessionToPopulate - 1
        ncs = 0
        ncs2 = 1
        ' Deals units across heats round-robin: ncs cycles 1 to the number of heats and ncs2 (the
        ' lane) rises after each full cycle. With 3 heats, R = 1, 2, 3, 4 go to heat/lane (1,1),
        ' (2,1), (3,1), (1,2).
        For R = 1 To Comp.OssNumTPI(SessionToPopulate)
            If ncs = Comp.OssNumHeats(SessionToPopulate) Then
                ncs = 1
                ncs2 += 1
            Else
                ncs += 1
            End If
            If tpTB0 Then
                Comp.OssDraw(SessionToPopulate, ncs, ncs2) = Results2(R)
            Else
                Comp.OssDraw(SessionToPopulate, ncs, ncs2) = SesPreResUnitID(PrevSession, R)
            End If
        Next
        Call UploadLiveStream1()
        Call WriteCompFile(sp_CompFileName)
    End Sub
    Private Sub CalculateBfinal_OLD()
        If tpAutoTest Then MsgBox("Do Not Use CalculateBfinal_OLD")
        End
    End Sub

    ''' <summary>
    ''' Builds the B-final from semi-final results instead of running it. The units ranked after the
    ''' last final's first heat are copied into the B-final heat of the last final with their race
    ''' results, PP and totals. That heat is then given positions, marked sorted and closed, and its
    ''' races are closed.
    ''' </summary>
    Private Sub CalculateBfinal()
        Dim ActualTeamsInBfinal As Integer
        Dim HC As Integer
        Dim hn As Integer
        Dim LocationOfTPIuTBF As Integer
        Dim NumOfExtraCols As Integer
        ActualTeamsInBfinal = Comp.OssNumTPI(Comp.NumSessions + 1)
        LocationOfTPIuTBF = Comp.OssNumLines(Comp.LastFinal, 1)
        ' Example: 10 units in the ranking and 6 lines in the last final's first heat give 4
        ' B-final units, ranks 7 to 10.
        NumOfExtraCols = ActualTeamsInBfinal - LocationOfTPIuTBF
        Dim TPIS(NumOfExtraCols) As String 'Dimension for exact number of uTBF teams'
        Dim TPIS_PP(NumOfExtraCols) As String
        Dim TPIS_Total(NumOfExtraCols) As String
        Dim SheetRaceNames(Comp.OsxNumRaces(Comp.FirstSemiFinal, 1)) As String
        Dim SheetRaceRE(Comp.OsxNumRaces(Comp.FirstSemiFinal, 1), NumOfExtraCols) As String
        Dim SheetRaceRS(Comp.OsxNumRaces(Comp.FirstSemiFinal, 1), NumOfExtraCols) As String
        Dim SheetTotalRaceRank(NumOfExtraCols) As String
        Dim SheetTotalRaceTime(NumOfExtraCols) As String
        Dim n As Integer
        Dim R As Integer
        Dim SectionNumber As Integer
        Dim TeamFound As Boolean
        Dim TPI As String
        Dim TPIfound As Boolean
        Dim TPR As Integer
        'Grab tpis from TBF, move to Bfinal, only one heat so ignore heats'
        'TBF line numbers begin just after the number of Sess1 tpis. Total BfinalTPIS = tpis in TBF'
        'Grab T1 tpis to use as total for each TBF tpi'
        For n = LocationOfTPIuTBF + 1 To LocationOfTPIuTBF + NumOfExtraCols
            TPIS(n - LocationOfTPIuTBF) = SesPreResUnitID(Comp.NumSessions + 1, n)
            TPIS_Total(n - LocationOfTPIuTBF) = Comp.OssTotal(SesPreResUnitID(Comp.NumSessions + 1, n), Comp.NumSessions + 1)
        Next
        'Grab race infoormation pertaining to Session1 (Comp.TBf_Final_Num)'
        For R = 1 To Comp.OsxNumRaces(Comp.FirstSemiFinal, 1)
            SheetRaceNames(R) = Comp.OsxRaces(Comp.FirstSemiFinal, 1, R)
        Next
        'Populate Spreadsheets TPI results...'
        For n = 1 To NumOfExtraCols
            TPI = TPIS(n)
            TeamFound = False
            TPIfound = False
            ' Finds the unit's heat and lane in the first semi-final draw; TeamFound marks a first
            ' match and TPIfound a second one.
            For HC = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal)
                For hn = 1 To Comp.OssNumLines(Comp.FirstSemiFinal, HC)
                    If TPI = Comp.OssDraw(Comp.FirstSemiFinal, HC, hn) Then
                        If TeamFound Then
                            TPIfound = True
                        End If
                        TeamFound = True
                        SectionNumber = HC
                        TPR = hn
                    End If
                Next
            Next
            ' These messages show whether or not auto-test is on, and the copy below still runs.
            If Not TeamFound Then
                MsgBox("Internal ERROR =0!")
            End If
            If TPIfound Then
                MsgBox("Internal ERROR >1!")
            End If
            'Now assign T1 fields to appropriate Bfinal Column'
            For R = 1 To Comp.OsxNumRaces(Comp.FirstSemiFinal, 1)
                SheetRaceRE(R, n) = Comp.OssRRE(Comp.FirstSemiFinal, SectionNumber, R, TPR)
                SheetRaceRS(R, n) = Comp.OssRRS(Comp.FirstSemiFinal, SectionNumber, R, TPR)
            Next
            SheetTotalRaceTime(n) = Comp.OssTRRE(Comp.FirstSemiFinal, SectionNumber, TPR)
            TPIS_PP(n) = Comp.OssPP(Comp.FirstSemiFinal, SectionNumber, TPR)
        Next
        ' Race and line counts are set before the copy loops, which use them as their bounds.
        Comp.OsxNumRaces(Comp.NumSessions + 1 + 1, Comp.B_FinalNum) = Comp.OsxNumRaces(Comp.NumSessions + 1, 1)
        Comp.OssNumLines(Comp.NumSessions + 1 + 1, Comp.B_FinalNum) = NumOfExtraCols
        For hn = 1 To NumOfExtraCols
            Comp.OssDraw(Comp.LastFinal, Comp.B_FinalNum, hn) = TPIS(hn)
        Next
        For R = 1 To Comp.OsxNumRaces(Comp.NumSessions + 1 + 1, Comp.B_FinalNum)
            Comp.OsxRaces(Comp.LastFinal, Comp.B_FinalNum, R) = SheetRaceNames(R)
            For hn = 1 To NumOfExtraCols
                Comp.OssRRE(Comp.LastFinal, Comp.B_FinalNum, R, hn) = SheetRaceRE(R, hn)
                Comp.OssRRS(Comp.LastFinal, Comp.B_FinalNum, R, hn) = SheetRaceRS(R, hn)
            Next
        Next
        For hn = 1 To NumOfExtraCols
            Comp.OssPP(Comp.LastFinal, Comp.B_FinalNum, hn) = TPIS_PP(hn)
            Comp.OssTotal(Comp.LastFinal, Comp.B_FinalNum, hn) = TPIS_Total(hn)
        Next
        ' Positions are filled after all totals are in place, and the heat is then marked closed
        ' and sorted so it is treated as finished.
        Call FillInPositions(Comp.LastFinal, Comp.B_FinalNum)
        Comp.OssHS(Comp.LastFinal, Comp.B_FinalNum) = HeatStatus.ClosedSorted
        For R = 1 To Comp.OsxNumRaces(Comp.NumSessions + Comp.NumSemiFinals + 1, Comp.B_FinalNum)
            Comp.OssRS(Comp.NumSessions + Comp.NumSemiFinals + 1, Comp.B_FinalNum, R) = RaceStatus.Closed
        Next
        Call WriteCompFile(sp_CompFileName)
    End Sub
    ''' <summary>
    ''' Returns team IDs to the first ID type and blanks the custom ID of each line in the given
    ''' heat, then saves.
    ''' </summary>
    Private Sub ResetCustomTPIIDs(ByVal cS As Integer, ByVal cH As Integer)
        Dim hln As Integer
        rbtn_TeamID1(1).Checked = True
        Comp.OSSTPIIDType = 1
        Comp.OSSTPICustomIDUsed = False
        For hln = 1 To Comp.OssNumLines(cS, cH)
            Comp.OSSTPICustomID(hln) = ""
        Next hln
        Call WriteCompFile(sp_CompFileName)
    End Sub
    ''' <summary>
    ''' Auto-test only: writes a text snapshot of one heat, with a line per unit showing race
    ''' results, PP, total, CF, GT and position.
    ''' </summary>
    Private Sub DumpOssInfo(ByVal DumpReason As String, ByVal cS As Integer, ByVal cH As Integer)
        Dim Line As String
        Dim LongestUnitName As Integer
        Dim NumRaces As Integer
        Dim R As Integer
        Dim hn As Integer
        Dim NameFound As Boolean
        Dim Vol As Integer
        If Not tpAutoTest Then Exit Sub
        LongestUnitName = 0
        NumRaces = 5
        NameFound = False
        Vol = -1
        ' Known reason codes become full sentences; any other text is written as given.
        If DumpReason = "Sort" Then DumpReason = "Heat has been Sorted"
        If DumpReason = "Update" Then DumpReason = "Heat has been Updated within the OSS Change functions"
        If DumpReason = "Close" Then DumpReason = "Heat has been Closed"
        Dim File1 As System.IO.StreamWriter
        Dim V2 As String
        If Comp.OssHS(cS, cH) = HeatStatus.ClosedSorted Then
            V2 = "Sorted"
        Else
            V2 = "Unsorted"
        End If
        ' A folder error is shown and the dump continues.
        Try
            IO.Directory.CreateDirectory(spFullPrintFolderName)
        Catch excep As Exception
            MsgBox(excep.Message)
        End Try
        Dim DFileInfoSorted As IO.FileInfo
        Dim DFileInfoUnsorted As IO.FileInfo
        ' Takes the lowest version number free for both the sorted and unsorted name, so the two
        ' kinds of dump share one numbering.
        Do Until NameFound
            Vol = Vol + 1
            DFileInfoUnsorted = New FileInfo(spFullPrintFolderName & "OssHeatDump_s" & cS & "_h" & cH & "_v" & Vol & "_Unsorted.txt")
            DFileInfoSorted = New FileInfo(spFullPrintFolderName & "OssHeatDump_s" & cS & "_h" & cH & "_v" & Vol & "_Sorted.txt")
            If Not (DFileInfoUnsorted.Exists Or DFileInfoSorted.Exists) Then NameFound = True
        Loop
        File1 = File.CreateText(spFullPrintFolderName & "OssHeatDump_s" & cS & "_h" & cH & "_v" & Vol & "_" & V2 & ".txt")
        File1.WriteLine("This file containes a snapshot of Session " & cS & ", Heat " & cH)
        File1.WriteLine("Reason for this dump: " & DumpReason)
        File1.WriteLine()
        ' The longest unit name sets the width of the name column and the indent of the header
        ' lines.
        For hn = 1 To Comp.OssNumLines(cS, cH)
            If Len(Comp.OssUnitName(cS, cH, hn)) > LongestUnitName Then
                LongestUnitName = Len(Comp.OssUnitName(cS, cH, hn))
            End If
        Next hn
        ' Tie-break elimination finals get an extra header line with "TB" over the two extra
        ' columns added further down.
        If Comp.isEF(cS) Then
            If Comp.TBeF(cH) Then
                ' Names shorter than 2 characters give no indent.
                Line = StrDup(Math.Max(0, LongestUnitName - 2), " "c)
                For R = 1 To Comp.OsxNumRaces(cS, cH)
                    If R < 10 Then
                        Line = Line & "           " 'RE=11'
                    Else
                        Line = Line & "           "
                    End If
                Next
                Line = Line & "                              TB   TB"
                File1.WriteLine(Line)
            End If
        End If
        Line = StrDup(Math.Max(0, LongestUnitName - 2), " "c)
        For R = 1 To Comp.OsxNumRaces(cS, cH)
            ' Each race header is 11 characters either way: "   R1    S1" for one digit and "  R10
            ' S10" for two, keeping columns aligned.
            If R < 10 Then
                Line = Line & "   R" & R & "    S" & R
            Else
                Line = Line & "  R" & R & "   S" & R
            End If
        Next
        ' Header fields are 5 or 6 characters wide, the same widths passed for the values below.
        Line = Line & "   PP   Tot    CF    GT  Pos"
        If Comp.isEF(cS) Then
            If Comp.TBeF(cH) Then
                Line = Line & "  Pos  Grp"
            End If
        End If
        File1.WriteLine(Line)
        For hn = 1 To Comp.OssNumLines(cS, cH)
            ' Pads the name with spaces and cuts it back to the column width, so every row starts
            ' its numbers at the same column.
            Line = Comp.OssUnitName(cS, cH, hn) & StrDup(LongestUnitName, " "c)
            Line = Strings.Left(Line, LongestUnitName)
            For R = 1 To Comp.OsxNumRaces(cS, cH)
                Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssRRE(cS, cH, R, hn)), " "c, 1, True, 5, False)
                Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssRRS(cS, cH, R, hn)), " "c, 1, True, 6, False)
            Next
            Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssPP(cS, cH, hn)), " "c, 1, True, 5, False)
            Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssTotal(cS, cH, hn)), " "c, 1, True, 6, False)
            Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssCF(cS, cH, hn)), " "c, 1, True, 6, False)
            Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssGT(cS, cH, hn)), " "c, 1, True, 6, False)
            ' Position is printed with 0 where the other fields use 1.
            Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.OssPos(cS, cH, hn)), " "c, 0, True, 5, False)
            If Comp.isEF(cS) Then
                If Comp.TBeF(cH) Then
                    Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.TBeFPos(cH, hn)), " "c, 1, True, 5, False)
                    Line = Line & PrepareNumForPrint2(GPC_StrToDbl(Comp.TBeFGroup(cH, hn)), " "c, 1, True, 5, False)
                End If
            End If
            File1.WriteLine(Line)
        Next hn
        File1.Close()
    End Sub
End Class
