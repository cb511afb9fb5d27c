' Sorts a heat's results into final order, resolves tie-breaks by count back, tracks which result
' text boxes have focus, and starts session result printing. ExecuteCountBackTBeF reads the TBeF
' groups of heat cH in the last session and counts, for each tied athlete, how often they reached
' each rank across the chosen sessions. It then passes each group to ResolveTBWithCB0, stores the
' resulting TBeFPos values and saves the competition file. The sort button asks the user to type
' SORT; SortHeat then reorders the draw by position, applies count back or TBeF positions, marks
' the heat ClosedSorted, disables the button and saves. The print buttons all go through one
' options dialog before calling PrintSessionResults4.
Imports System.IO

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form


#Region "Sort Heat at OSS and TBeF if needed"

    ''' <summary>
    ''' Builds a rank-count table for every athlete in each TBeF group of heat cH in the last
    ''' session, lets ResolveTBWithCB0 order each group, and writes the outcome to Comp.TBeFPos. Any
    ''' group left unresolved sets the heat back to Active.
    ''' </summary>
    Private Sub ExecuteCountBackTBeF(ByVal cH As Integer)

        'It is assumed that to get here Count Back in Sessions has already been run so that a valid TBeF string is available for all lines in the Heat

        Dim Line1 As Integer, Line2 As Integer, Line3 As Integer
        Dim R1 As Integer, R2 As Integer, R3 As Integer
        Dim TotR1 As Integer, TotR2 As Integer, TotR3 As Integer
        Dim CountBackCode1(,) As Integer, CountBackCode2(,,) As Integer
        Dim tCBC1 As Integer, tCBC2 As Integer
        Dim EndSession As Integer, tLastSess As Integer
        Dim tHT As Integer, tHA As Integer
        Dim pAllResolved As Boolean
        Dim pDoSortArray As Boolean = False

        ' Count back for TBeF only runs when the tpTB0 option is on; otherwise nothing in the heat
        ' changes.
        If tpTB0 = False Then
            Exit Sub
        End If

        If Comp.TotalsOnly Then
            MsgBox("Count Back can't run with Totals Only.", MsgBoxStyle.Critical, "CB an TO error")
            Exit Sub
        End If

        ' The last session, after all sessions, semi-finals and finals, is the one whose heat
        ' holds the TBeF group numbers.
        EndSession = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals

        Dim TBeFGroup As Integer
        Dim LTBG(), MaxLTBG As Integer
        Dim TBLn() As String
        Dim TBeFLines(,) As String, TieBreaks(,) As String
        Dim tTB As Single, tLT As Single
        Dim tLst As ArrayList

        Dim Sess As Integer, iTB As Integer
        Dim swCBC As StreamWriter
        Dim tSess As Integer
        Dim tFileName As FileInfo
        Dim tFileNameExists As Boolean
        Dim fCBC As Integer, tB As Boolean

        Dim TBStr As String

        'find the greater TBeFgroup number plus 1 (element zero in the arrays won't be used)
        TBeFGroup = 0
        ' Group numbers start at 1, so the highest one found sizes the arrays below. If no line
        ' has a group, TBeFGroup stays 0 and none of the group loops run.
        For iTB = 1 To Comp.OssNumLines(EndSession, cH)
            If TBeFGroup < M4.GPC_StrToInt(Comp.TBeFGroup(cH, iTB)) Then TBeFGroup = Comp.TBeFGroup(cH, iTB)
        Next iTB

        ReDim LTBG(TBeFGroup)

        ' record number of ties per group
        For iTB = 1 To Comp.OssNumLines(EndSession, cH)
            For Line1 = 1 To TBeFGroup
                ' LTBG(g) ends as the number of lines in group g. For example, groups 1,1,2,0 give
                ' LTBG(1)=2 and LTBG(2)=1.
                If CInt(Comp.TBeFGroup(cH, iTB)) = Line1 Then LTBG(Line1) += 1
            Next Line1
        Next iTB

        MaxLTBG = 0
        For Line1 = 1 To TBeFGroup
            If MaxLTBG < LTBG(Line1) Then MaxLTBG = LTBG(Line1)
        Next Line1

        ' The second dimension is sized to the largest group, so smaller groups leave their upper
        ' slots empty. Names are stored in the heat's line order.
        ReDim TieBreaks(TBeFGroup, MaxLTBG)

        ' record names of tied athletes
        For Line1 = 1 To TBeFGroup
            tTB = 0
            For Line2 = 1 To Comp.OssNumLines(EndSession, cH)
                If CInt(Comp.TBeFGroup(cH, Line2)) = Line1 Then
                    tTB = tTB + 1
                    TieBreaks(Line1, tTB) = Comp.OssDraw(EndSession, cH, Line2)
                End If
            Next Line2
        Next Line1

        ReDim TBeFLines(TBeFGroup, MaxLTBG)

        tSess = 0
        R3 = 9999

        ' Chooses which sessions count: only the final, both finals, or all sessions when there
        ' are no finals. CFtoFinals overrides these and uses every session through the last.
        If Comp.NumFinals = 1 Then
            tSess = Comp.NumSessions + Comp.NumSemiFinals + 1
            tLastSess = Comp.NumSessions + Comp.NumSemiFinals + 1
        End If
        If Comp.NumFinals = 2 Then
            tSess = Comp.NumSessions + Comp.NumSemiFinals + 1
            tLastSess = Comp.NumSessions + Comp.NumSemiFinals + 2
        End If
        If Comp.NumFinals = 0 Then
            tSess = 1
            tLastSess = Comp.NumSessions
        End If
        If Comp.CFtoFinals Then
            tSess = 1
            tLastSess = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
        End If
        ' tSess is still 0 only when NumFinals is not 0, 1 or 2 and CFtoFinals is off.
        If tSess = 0 Then
            MsgBox("Internal Error", MsgBoxStyle.OkOnly)
        End If

        ' R3 is the number of lines in the final heat. It limits how many rank counts are handed
        ' to ResolveTBWithCB0.
        R3 = Comp.OssNumLines(EndSession, cH)

        TotR1 = 0
        pAllResolved = True

        ' get name order and number of PB according to earlier sessions

        tLst = New ArrayList

        ' Indexed as (group, athlete within group, rank). Each cell counts the races in which that
        ' athlete achieved that rank in their heat.
        ReDim CountBackCode2(TBeFGroup, TBeFLines.GetUpperBound(1), MaxUsedLines)

        For Line1 = 1 To TBeFGroup
            For Line2 = 1 To LTBG(Line1)
                For Sess = tSess To tLastSess
                    tB = False
                    ' Finds the athlete's heat and line in this session by matching the draw name.
                    ' The first match ends both loops.
                    For Line3 = 1 To Comp.OssNumHeats(Sess)
                        For iTB = 1 To Comp.OssNumLines(Sess, Line3)
                            If TieBreaks(Line1, Line2) = Comp.OssDraw(Sess, Line3, iTB) Then
                                tHT = Line3
                                tHA = iTB
                                tB = True
                            End If
                            If tB = True Then Exit For
                        Next iTB
                        If tB = True Then Exit For
                    Next Line3

                    ' For each race in that heat, the athlete's result is ranked against every
                    ' line of the heat, and the count for that rank is increased by one.
                    For Line3 = 1 To Comp.OsxNumRaces(Sess, tHT)
                        tLT = Comp.OssRRE(Sess, tHT, Line3, tHA)

                        tLst.Clear()
                        ' The 999 entry sorts to index 0 after the descending sort, so list index
                        ' R1 matches rank R1 for results below it.
                        tLst.Add(999.0F)
                        For R1 = 1 To Comp.OssNumLines(Sess, tHT)
                            tLst.Add(CSng(Comp.OssRRE(Sess, tHT, Line3, R1)))
                        Next R1
                        tLst.Sort()
                        tLst.Reverse()
                        For R1 = 1 To Comp.OssNumLines(Sess, tHT)
                            ' The first equal value wins, so tied results share the better rank.
                            ' For example, results 7, 5, 7 give the list 999,7,7,5: both 7s get
                            ' rank 1 and the 5 gets rank 3.
                            If tLT = CSng(tLst(R1)) Then
                                CountBackCode2(Line1, Line2, R1) = CountBackCode2(Line1, Line2, R1) + 1
                                Exit For
                            End If
                        Next R1
                    Next Line3

                Next Sess

            Next Line2

        Next Line1

        'open Print File for info
        R2 = 1
        TotR2 = 0

        ' In auto-test mode, a text report of the rank counts per tied athlete can be written to
        ' the print folder.
        If tpAutoTest Then
            If tp_PrintCountBackInfo Then
                Try
                    Using oSR As New StreamReader("D:\AutoTestTemp\OSSupdate.txt")
                        TBStr = oSR.ReadLine()
                    End Using
                Catch ex As Exception
                End Try

                Try
                    System.IO.Directory.CreateDirectory(spFullPrintFolderName)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try


                tFileNameExists = False
                fCBC = 0
                ' Picks the first version number without an existing file, so earlier reports are
                ' kept. If _v1 and _v2 exist, the report goes to _v3.
                Do Until tFileNameExists = True
                    fCBC = fCBC + 1
                    tFileName = New FileInfo(spFullPrintFolderName & "CountBackInfoTBeF_v" & fCBC & ".txt")
                    If tFileName.Exists = False Then tFileNameExists = True
                Loop

                swCBC = File.CreateText(spFullPrintFolderName & "CountBackInfoTBeF_v" & fCBC & ".txt")

                ' Every rank up to the third dimension's bound is printed, including ranks beyond
                ' the heat's line count.
                tCBC2 = CountBackCode2.GetUpperBound(2)
                For Line1 = 1 To TBeFGroup
                    swCBC.WriteLine("")
                    swCBC.WriteLine("Session = " & CurrentlyDisplayedSession & ", Heat = " & CurrentlyDisplayedHeat)
                    swCBC.WriteLine("")
                    swCBC.WriteLine("**********************************************************")
                    swCBC.WriteLine("TBeF group " & Line1 & ":")

                    For Line2 = 1 To LTBG(Line1)
                        swCBC.WriteLine("")
                        swCBC.WriteLine("  " & TieBreaks(Line1, Line2) & ":")

                        For tCBC1 = 1 To tCBC2
                            swCBC.WriteLine("    Number of " & tCBC1 & ". positions = " & CountBackCode2(Line1, Line2, tCBC1))
                        Next tCBC1
                    Next Line2
                Next Line1
                swCBC.WriteLine(vbCrLf & "Number of Lines that will be used = " & R3)
                swCBC.Close()
            End If
        End If

        Dim Base2() As Boolean

        TotR2 = 0
        TotR3 = R3

        ' Each group is resolved on its own: names go into TBLn, a flag per athlete into Base2,
        ' and a rank-by-athlete copy of the counts into CountBackCode1.
        For Line1 = 1 To TBeFGroup


            ReDim TBLn(LTBG(Line1))
            For Line2 = 1 To LTBG(Line1)
                TBLn(Line2) = TieBreaks(Line1, Line2)
            Next Line2

            ReDim Base2(LTBG(Line1))

            ' The counts are transposed to (rank, athlete), and only ranks 1 to TotR3 are copied.
            ReDim CountBackCode1(TotR3, LTBG(Line1))
            For R2 = 1 To TotR3
                For Line2 = 1 To LTBG(Line1)
                    CountBackCode1(R2, Line2) = CountBackCode2(Line1, Line2, R2)
                Next Line2
            Next R2

            ResolveTBWithCB0(1, LTBG(Line1), TBLn, Base2, CountBackCode1)

            ' The index a name holds in TBLn after ResolveTBWithCB0 becomes that line's TBeFPos. A
            ' name whose Base2 flag is False gets a blank position instead.
            For R2 = 1 To Comp.OssNumLines(EndSession, cH)
                For Line2 = 1 To LTBG(Line1)
                    If Comp.OssDraw(EndSession, cH, R2) = TBLn(Line2) Then
                        If Base2(Line2) = True Then
                            Comp.TBeFPos(cH, R2) = CStr(Line2)
                        Else
                            Comp.TBeFPos(cH, R2) = ""
                        End If
                    End If
                Next Line2
            Next R2

            For Line2 = 1 To LTBG(Line1)
                If Base2(Line2) = False Then pAllResolved = False
            Next Line2
        Next Line1

        ' Leaving the heat Active keeps it open so the remaining ties can be settled by hand.
        If pAllResolved = False Then
            Comp.OssHS(EndSession, cH) = HeatStatus.Active
        End If

        R1 = 0
        CheckTBeFColumns(EndSession, cH)

        ' In auto-test mode, the user is told that count back was applied, and also told when some
        ' ties still need manual resolution.
        If pDoSortArray = False AndAlso TBeFGroup > 0 AndAlso tpAutoTest Then
            Dim AutoTestCaption As String = "Automatic Count Back Resolving for TBeF (S" & EndSession & " H" & cH & ")"
            Dim AutoTestText_1 As String
            Dim AutoTestText_2 As String

            AutoTestText_1 = "This final has one or more Tie-Breaks." & vbCrLf & vbCrLf
            AutoTestText_2 = "These Tie-Breaks have been resolved using Count Back."

            MsgBox(AutoTestText_1 & AutoTestText_2, MsgBoxStyle.OkOnly, AutoTestCaption)

            If pAllResolved = False Then

                AutoTestCaption = "Automatic Count Back Failed for TBeF (S" & EndSession & " H" & cH & ")"

                AutoTestText_1 = "This final has one or more Tie-Breaks." & vbCrLf & vbCrLf
                AutoTestText_2 = "Count Back was not able to resolve all Tie-Breaks." & vbCrLf & vbCrLf

                Dim AutoTestText_3 As String = "The remaining Tie-Breaks must be resolved manually."

                MsgBox(AutoTestText_1 & AutoTestText_2 & AutoTestText_3, MsgBoxStyle.OkOnly, AutoTestCaption)

            End If
        End If

        ' Saves the competition so the TBeFPos values and any status change persist.
        WriteCompFile(sp_CompFileName)
    End Sub

    ''' <summary>
    ''' The confirmation asks the user to type the word, because sorting cannot be undone. Cancel or
    ''' any other text leaves the heat untouched.
    ''' </summary>
    Private Sub xbtn_SortHeat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SortHeat.Click
        Dim tSession As Integer = CurrentlyDisplayedSession
        Dim tHeat As Integer = CurrentlyDisplayedHeat

        Dim Result As Boolean = False
        Dim InputTitle As String = "Sorting this Heat"
        Dim InputText1 As String = "                 **** WARNING! ****" & vbCrLf & vbCrLf
        Dim InputText2 As String = _
            "Before sorting this heat please note the following:" & vbCrLf & vbCrLf
        Dim InputText3 As String = _
            "The sorting of a heat can not be undone. Once a heat has been sorted it will have to stay sorted." & vbCrLf & vbCrLf
        Dim InputText4 As String = _
            "Write 'SORT' in the input box below and press OK to Sort this Heat. Otherwise press Cancel."
        Dim InputText As String = InputText1 & InputText2 & InputText3 & InputText4

        ' Open input dialog
        Dim Reply As String = InputBox(InputText, InputTitle, "", -1, -1)
        ' Lower-casing makes the check case-insensitive, so SORT, Sort and sort are all accepted.
        Reply = Reply.ToLower
        If Reply = "sort" Then
            Result = True
        End If
        If Result = True Then
            ' LoadHeat runs after SortHeat so the form shows the reordered draw.
            SortHeat(tSession, tHeat)
            LoadHeat(tSession, tHeat)
        End If

    End Sub

    ''' <summary>
    ''' Reorders the heat's draw names by their numeric OssPos, marks the heat ClosedSorted, then
    ''' runs count back or TBeF ordering depending on the session type. It finishes by refreshing
    ''' outside consumers and saving.
    ''' </summary>
    Private Sub SortHeat(ByVal S As Integer, ByVal H As Integer)
        'Sort OSS Heat form below
        Dim Line1 As Integer, Line2 As Integer
        ' Both arrays are 1-based like the Comp line indexes; element 0 is not used.
        Dim OSS_Info(Comp.OssNumLines(S, H)) As String
        Dim OSS_NumOrder(Comp.OssNumLines(S, H)) As Integer
        Dim B As String, AC As String
        Dim tT1 As String, tT2 As String

        ' load order of OSS
        For Line1 = 1 To Comp.OssNumLines(S, H)
            OSS_Info(Line1) = Comp.OssDraw(S, H, Line1)
            OSS_NumOrder(Line1) = M4.GPC_StrToInt(Comp.OssPos(S, H, Line1))
        Next Line1

        'sort lines in numerical order
        Dim bDone As Boolean = False
        ' A bubble sort that repeats passes until one makes no swap. Names move together with
        ' their positions, so positions 3,1,2 reorder the names to match 1,2,3.
        Do While bDone = False
            bDone = True
            For Line1 = 1 To Comp.OssNumLines(S, H) - 1
                If OSS_NumOrder(Line1) > OSS_NumOrder(Line1 + 1) Then
                    bDone = False
                    AC = OSS_Info(Line1)
                    B = OSS_Info(Line1 + 1)
                    OSS_Info(Line1) = B
                    OSS_Info(Line1 + 1) = AC

                    tT1 = OSS_NumOrder(Line1)
                    tT2 = OSS_NumOrder(Line1 + 1)
                    OSS_NumOrder(Line1) = tT2
                    OSS_NumOrder(Line1 + 1) = tT1
                End If
            Next Line1
        Loop

        'save heat as sorted
        Comp.OssHS(S, H) = HeatStatus.ClosedSorted

        ' Only the names are written back; OssPos keeps its per-line values until the renumbering
        ' below.
        For Line1 = 1 To Comp.OssNumLines(S, H)
            Comp.OssDraw(S, H, Line1) = OSS_Info(Line1)
        Next Line1

        ' Ordinary sessions go through the session and seeding count back; sessions where isEF is
        ' true use TBeF positions instead.
        If Comp.isEF(S) = False Then
            ExecuteCountBackSessionSeedingHeat("Heat", S, H, True, False)
        End If

        If Comp.isEF(S) Then
            If Comp.TBeF(H) Then
                If tpTB0 = True Then

                    'sort by TBeFPos
                    Dim Start As Integer, Finish As Integer
                    Dim Gr1 As Integer

                    ' Looks for runs of consecutive lines sharing the same positive TBeFGroup.
                    ' Each run is then sorted on its own.
                    For Line1 = 1 To Comp.OssNumLines(S, H)
                        If M4.GPC_StrToInt(Comp.TBeFGroup(H, Line1)) > 0 Then
                            Gr1 = M4.GPC_StrToInt(Comp.TBeFGroup(H, Line1))
                            Start = Line1
                            ' The bound check comes first so TBeFGroup is never read past the last
                            ' line once the run reaches the end of the heat.
                            Do While Line1 <= Comp.OssNumLines(S, H) AndAlso Gr1 = M4.GPC_StrToInt(Comp.TBeFGroup(H, Line1))
                                Line1 = Line1 + 1
                            Loop
                            ' Steps back to the run's last line, so the For loop's increment
                            ' continues with the first line after the run.
                            Line1 = Line1 - 1
                            Finish = Line1
                            bDone = False
                            Do While bDone = False
                                bDone = True
                                For Line2 = Start To Finish - 1
                                    ' Sorts within the run by TBeFPos, swapping the draw name and
                                    ' its TBeFPos together so each athlete keeps their own
                                    ' position.
                                    If M4.GPC_StrToInt(Comp.TBeFPos(H, Line2)) > M4.GPC_StrToInt(Comp.TBeFPos(H, Line2 + 1)) Then
                                        bDone = False

                                        AC = Comp.OssDraw(S, H, Line2)
                                        B = Comp.OssDraw(S, H, Line2 + 1)
                                        Comp.OssDraw(S, H, Line2) = B
                                        Comp.OssDraw(S, H, Line2 + 1) = AC

                                        AC = Comp.TBeFPos(H, Line2)
                                        B = Comp.TBeFPos(H, Line2 + 1)
                                        Comp.TBeFPos(H, Line2) = B
                                        Comp.TBeFPos(H, Line2 + 1) = AC

                                    End If
                                Next Line2
                            Loop
                        End If
                    Next Line1

                    Dim AutoTestLongText As String
                    Dim AutoTestCaption As String
                    Dim MsgBoxStyle1 As Integer

                    AutoTestLongText = "Using TBeF values to Resolve a Sorted Heat (S" & S & " H" & H & ")"

                    MsgBoxStyle1 = MsgBoxStyle.OkOnly Or _
                                  MsgBoxStyle.Information
                    AutoTestCaption = "Using TBeF values to Resolve a Sorted Heat (S" & S & " H" & H & ")"
                    MsgBox(AutoTestLongText, MsgBoxStyle1, AutoTestCaption)

                End If
            End If
        End If

        ' With tpTB0 on, positions are rewritten as 1..n to match the new line order.
        If tpTB0 = True Then

            For Line1 = 1 To Comp.OssNumLines(S, H)
                Comp.OssPos(S, H, Line1) = CStr(Line1)
            Next Line1

        End If

        ' Disabling the button stops a second sort of the same heat from this form.
        btn_SortHeat.Enabled = False

        UploadLiveStream1()

        DumpOssInfo("Sort", S, H)
        RegistratePanelAutoInput(S, H)

        WriteCompFile(sp_CompFileName)

    End Sub

    Private Sub SortHeat3(ByVal S As Integer, ByVal H As Integer)
        MsgBox("Not used")
    End Sub

    Private Sub SortHeat2(ByVal S As Integer, ByVal H As Integer)
        MsgBox("Not used")
    End Sub

#End Region

#Region "Handlers for Focus gets and lost on Updates"

    ''' <summary>
    ''' Control names are expected in the form "a.b", with both parts parsed as integers. They index
    ''' the flag telling the RRE update code that this box has focus; LostFocus clears the same
    ''' flag.
    ''' </summary>
    Public Sub Handler_tbox_RRE_GotFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim sArray() As String = SenderString.Split(".")
        Dim Level1 As Integer = CType(sArray(0), Integer)
        Dim Level2 As Integer = CType(sArray(1), Integer)
        tbox_RRE_ExecuteCode(Level1, Level2) = True
    End Sub
    Public Sub Handler_tbox_RRE_LostFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim sArray() As String = SenderString.Split(".")
        Dim Level1 As Integer = CType(sArray(0), Integer)
        Dim Level2 As Integer = CType(sArray(1), Integer)
        tbox_RRE_ExecuteCode(Level1, Level2) = False
    End Sub

    ''' <summary>
    ''' Only the first part of the name is used as the index for the PP flag.
    ''' </summary>
    Public Sub Handler_tbox_PP_GotFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim sArray() As String = SenderString.Split(".")
        Dim Level1 As Integer = CType(sArray(0), Integer)
        Dim tS As Integer = CurrentlyDisplayedSession
        Dim tH As Integer = CurrentlyDisplayedHeat
        tbox_PP_ExecuteCode(Level1) = True
    End Sub

    Public Sub Handler_tbox_PP_LostFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim sArray() As String = SenderString.Split(".")
        Dim Level1 As Integer = CType(sArray(0), Integer)
        tbox_PP_ExecuteCode(Level1) = False
    End Sub
    ''' <summary>
    ''' For TRRE boxes, the whole control name is parsed as a single integer index.
    ''' </summary>
    Public Sub Handler_tbox_TRRE_GotFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim Level1 As Integer = CType(SenderString, Integer)
        tbox_TRRE_ExecuteCode(Level1) = True
    End Sub
    Public Sub Handler_tbox_TRRE_LostFocus(ByVal Sender As Object, ByVal e As EventArgs)
        Dim SenderString As String = CType(Sender, TextBox).Name
        Dim Level1 As Integer = CType(SenderString, Integer)
        tbox_TRRE_ExecuteCode(Level1) = False
    End Sub

#End Region

#Region "Print Session Result"

    ''' <summary>
    ''' Each print button passes its session identifier as text. The semi-final and final buttons
    ''' take theirs from Comp.
    ''' </summary>
    Private Sub btn_PrintSession1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintSession1.Click
        PrintSessionResultsUserInput(False, "1")
    End Sub
    Private Sub btn_PrintSession2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintSession2.Click
        PrintSessionResultsUserInput(False, "2")
    End Sub
    Private Sub btn_PrintSession3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintSession3.Click
        PrintSessionResultsUserInput(False, "3")
    End Sub
    Private Sub btn_PrintSession4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintSession4.Click
        PrintSessionResultsUserInput(False, "4")
    End Sub
    Private Sub btn_PrintSemiFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintSemiFinal.Click
        PrintSessionResultsUserInput(False, Comp.FirstSemiFinal)
    End Sub

    Private Sub btn_PrintFinals1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintFinals1.Click
        PrintSessionResultsUserInput(False, Comp.FirstFinal)
    End Sub


    Private Sub btn_PrintFinalsAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintFinalsAll.Click
        PrintSessionResultsUserInput(False, Comp.LastFinal)
    End Sub

    ''' <summary>
    ''' Shows the print options dialog and, unless it is cancelled, prints the "All" summary. When
    ''' not uploading, it also prints the selected session given by PrintInfo.
    ''' </summary>
    Private Sub PrintSessionResultsUserInput(ByVal Upload As Boolean, ByVal PrintInfo As String)

        Dim UseAbbrev As Boolean
        Dim UseFlags As Boolean
        Dim tB(2) As Boolean
        Dim tC(2) As Boolean

        ' tC(0) is True only when not uploading. tC(1) follows whether the competition type is
        ' "Pair", and tC(2) follows the national flags setting.
        If Upload = True Then
            tC(0) = False
        Else
            tC(0) = True
        End If
        If Comp.Type = "Pair" Then
            tC(1) = True
            tB(1) = False
        Else
            tC(1) = False
            tB(1) = False
        End If
        If Comp.UseNationalFlags Then
            tC(2) = True
            tB(2) = True
        Else
            tC(2) = False
            tB(2) = False
        End If

        Dim TeamAbbrevResult As DialogResult

        ' The dialog gets the same tB array that is read after it closes, so the choices it
        ' records end up in tB(1) and tB(2).
        Dim myDialog As New frm_PrtSesSum(tB, tC)

        TeamAbbrevResult = myDialog.ShowDialog()
        myDialog.Dispose()

        If TeamAbbrevResult = DialogResult.Cancel Then
        Else
            ' tB is a local array, so it can still be read after the dialog has been disposed.
            UseAbbrev = tB(1)
            UseFlags = tB(2)

            ' Both UseAbbrev branches make the same calls with the flag passed through. An upload
            ' prints only "All"; otherwise "All" is printed first and then the session named by
            ' PrintInfo.
            If Upload Then
                If UseAbbrev = False Then
                    PrintSessionResults4(False, "All", UseAbbrev, UseFlags)
                End If
                If UseAbbrev Then
                    PrintSessionResults4(False, "All", UseAbbrev, UseFlags)
                End If
            Else
                If UseAbbrev = False Then
                    PrintSessionResults4(False, "All", UseAbbrev, UseFlags)
                End If
                If UseAbbrev = False Then
                    PrintSessionResults4(True, PrintInfo, UseAbbrev, UseFlags)
                End If
                If UseAbbrev Then
                    PrintSessionResults4(False, "All", UseAbbrev, UseFlags)
                End If
                If UseAbbrev Then
                    PrintSessionResults4(True, PrintInfo, UseAbbrev, UseFlags)
                End If
            End If
        End If

    End Sub

#End Region


End Class
