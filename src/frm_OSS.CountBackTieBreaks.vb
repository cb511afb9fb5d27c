' Resolves tie-break groups by count back. For each unit in each group, it counts how often the
' unit finished 1st, 2nd, 3rd and so on across the races of the chosen sessions. ResolveTBWithCB
' then ranks each group by its 1st-place counts, and where units are still level it recurses into
' their later-place counts. Ranked units receive their position. Units still tied are left blank
' for manual entry, and the result is then written back to the competition data and reloaded into
' the panel.
Partial Class frm_OSS
    Inherits System.Windows.Forms.Form

#Region "Tie Break - general operations"
#Region "Count Back"
    ''' <summary>
    ''' xPanel 1 uses the normal sessions. xPanel 2 uses the semi-final sessions, which follow the
    ''' normal sessions in numbering.
    ''' </summary>
    Private Sub ExecuteCountBackTB1TB2(ByVal xPanel As Integer)

        Dim HeatStart, HeatEnd, HeatNum, orgHeatNum As Integer
        Dim PlsLine, PlsRun, xRun As Integer
        Dim CBFinish As Boolean = True
        Dim DoneAT() As Boolean
        Dim Found As Boolean
        Dim SMN, SM3, SM2, SM1 As String
        Dim GroupNum As Integer
        Dim orgNumXPos(,,) As Integer
        Dim TB_NewName(,,) As String
        Dim LevelNumXPos(,) As Integer
        Dim sx, sy, sxMax, NxLines As Integer
        Dim xTemp() As String
        Dim u, Heat As Integer
        Dim raceDis As Single
        Dim dump As New ArrayList

        If M3b.Comp.TotalsOnly Then
            MsgBox("Count Back can't run with Totals Only.", MsgBoxStyle.Critical, Title:="CB an TO error1")
            Exit Sub
        End If

        sxMax = 9999
        ' If panel 2 has no semi-finals, it falls back to the normal session range.
        Select Case xPanel
            Case 1
                HeatStart = 1
                HeatEnd = M3b.Comp.NumSessions
            Case 2
                If M3b.Comp.NumSemiFinals = 0 Then
                    HeatStart = 1
                    HeatEnd = M3b.Comp.NumSessions
                Else
                    HeatStart = M3b.Comp.NumSessions + 1
                    HeatEnd = M3b.Comp.NumSessions + M3b.Comp.NumSemiFinals
                End If
            Case Else
                MsgBox("Invalied value for xPanel = " & xPanel)
        End Select

        ' sxMax ends as the fewest lines in any heat of the range. Only places that can occur in
        ' every heat are compared later.
        For orgHeatNum = HeatStart To HeatEnd
            For orgPlsLine = 1 To M3b.Comp.OssNumHeats(orgHeatNum)
                sxMax = Math.Min(sxMax, M3b.Comp.OssNumLines(orgHeatNum, orgPlsLine))
            Next
        Next

        ' All three arrays are used from index 1. The last index of orgNumXPos is a finishing
        ' place, and the value is how many races the unit finished in that place.
        ReDim orgNumXPos(TB_NumGroups(xPanel), TB_Pos.GetUpperBound(2), MaxUsedLines)   'TB_posisjon, NOT XPos
        ReDim TB_NewName(TB_NumGroups(xPanel), TB_Pos.GetUpperBound(2), MaxUsedLines)

        For GroupNum = 1 To TB_NumGroups(xPanel)
            For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                For Heat = HeatStart To HeatEnd
                    Found = False

                    ' A unit sits on one line of one heat per session. If it is not found in the
                    ' session, that session is skipped.
                    For orgHeatNum = 1 To M3b.Comp.OssNumHeats(Heat)
                        For orgPlsLine = 1 To M3b.Comp.OssNumLines(Heat, orgHeatNum)
                            If TB_UnitID(xPanel, GroupNum, u) = M3b.Comp.OssDraw(Heat, orgHeatNum, orgPlsLine) Then
                                HeatNum = orgHeatNum
                                PlsLine = orgPlsLine
                                Found = True
                                Exit For
                            End If
                        Next
                        If Found Then Exit For
                    Next
                    ' A unit not drawn in this session has no places to count here.
                    If Not Found Then Continue For

                    For xRun = 1 To M3b.Comp.OsxNumRaces(Heat, HeatNum)
                        raceDis = CSng(M3b.Comp.OssRRE(Heat, HeatNum, xRun, PlsLine))

                        ' The 999 sentinel sorts to index 0 after the descending sort, so the
                        ' results sit at indices 1..n and each index equals a place. This requires
                        ' every result to be below 999. A higher result ranks better.
                        dump.Clear()
                        dump.Add(999.0F)
                        For xPlsLine = 1 To M3b.Comp.OssNumLines(Heat, HeatNum)
                            dump.Add(CSng(M3b.Comp.OssRRE(Heat, HeatNum, xRun, xPlsLine)))
                        Next
                        dump.Sort()
                        dump.Reverse()

                        ' The first match gives the place, so tied results share the better place.
                        ' For example, results 5, 3, 3 sort to 999, 5, 3, 3, and both lines with 3
                        ' count as 2nd place.
                        For xPlsLine = 1 To M3b.Comp.OssNumLines(Heat, HeatNum)
                            If raceDis = CSng(dump(xPlsLine)) Then
                                orgNumXPos(GroupNum, u, xPlsLine) += 1
                                Exit For
                            End If
                        Next
                    Next
                Next
            Next
        Next

        PlsRun = 1
        ' A per-place report is written only when both the auto-test flag and the print flag are
        ' set.
        If M12.tpAutoTest = True And M12.tp_PrintCountBackInfo = True Then
            Try
                Using objReader As New System.IO.StreamReader("D:\AutoTestTemp\OSSupdate.txt")
                    With objReader
                        SMN = .ReadLine()
                    End With
                End Using
            Catch Excep As Exception
            End Try

            Try
                System.IO.Directory.CreateDirectory(M12.spFullPrintFolderName)
            Catch Excep As Exception
                MsgBox(Excep.Message)
            End Try

            Dim count As Integer = 0
            Dim ExistFile As Boolean = False
            Dim sw As IO.StreamWriter

            ' Version numbers are tried from 1 until an unused file name is found, so earlier
            ' reports are never overwritten.
            While ExistFile = False
                count += 1
                Dim newfile As New System.IO.FileInfo(M12.spFullPrintFolderName & "CountBackInfo" & xPanel & "_v" & count & ".txt")
                If newfile.Exists Then
                Else
                    ExistFile = True
                End If
            End While

            sw = System.IO.File.CreateText(M12.spFullPrintFolderName & "CountBackInfo" & xPanel & "_v" & count & ".txt")

            ' sy is the full place bound, so the report lists every place, including those beyond
            ' sxMax.
            sy = orgNumXPos.GetUpperBound(2)
            For GroupNum = 1 To TB_NumGroups(xPanel)
                sw.WriteLine("")
                sw.WriteLine("")
                sw.WriteLine("**********************************************************")
                sw.WriteLine("TB group " & GroupNum & ":")
                For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                    sw.WriteLine("")
                    sw.WriteLine("  " & M3b.Comp.UnitName(TB_UnitID(xPanel, GroupNum, u)) & ":")
                    For sx = 1 To sy
                        sw.WriteLine("    Number of " & sx & ". positions = " & orgNumXPos(GroupNum, u, sx))
                    Next
                Next
            Next
            sw.WriteLine(vbCrLf & "Number of Lines that will be used = " & sxMax)
            sw.Close()
        End If

        NxLines = sxMax

        For GroupNum = 1 To TB_NumGroups(xPanel)
            ReDim xTemp(TB_NumTPIinGroups(xPanel, GroupNum))
            For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                xTemp(u) = TB_UnitID(xPanel, GroupNum, u)
            Next
            ReDim DoneAT(TB_NumTPIinGroups(xPanel, GroupNum)) 'TPI i used to be at
            ' LevelNumXPos(level, unit) holds how many times the unit finished in place "level".
            ' Level 1 is compared first.
            ReDim LevelNumXPos(NxLines, TB_NumTPIinGroups(xPanel, GroupNum))

            For sx = 1 To NxLines
                For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                    LevelNumXPos(sx, u) = orgNumXPos(GroupNum, u, sx)
                Next
            Next
            ' On return, xTemp is reordered best first and DoneAT marks the units whose place was
            ' decided.
            ResolveTBWithCB(1, TB_NumTPIinGroups(xPanel, GroupNum), xTemp, DoneAT, LevelNumXPos)
            ' A decided unit's position is its index after sorting. Undecided units are blanked so
            ' they can be filled in by hand.
            For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                If DoneAT(u) = True Then
                    cbox_TB_Pos(xPanel, GroupNum, u).Text = u
                    TB_Pos(xPanel, GroupNum, u) = u
                Else
                    cbox_TB_Pos(xPanel, GroupNum, u).Text = ""
                    TB_Pos(xPanel, GroupNum, u) = ""
                End If
                lbl_TB_Name(xPanel, GroupNum, u).Text = M3b.Comp.UnitName(xTemp(u))
                TB_UnitID(xPanel, GroupNum, u) = xTemp(u)
            Next

            For u = 1 To TB_NumTPIinGroups(xPanel, GroupNum)
                If DoneAT(u) = False Then
                    CBFinish = False
                End If
            Next
        Next

        If CBFinish = True Then
            SM1 = "Count Back Succeeded."
            SM2 = "The Tie Break / Run Off has been resolved with use of Count Back." & vbCrLf & vbCrLf
            SM3 = "Please verify and close the Tie-Break(s) manually."
            MessageBox.Show(SM2 & SM3, SM1, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            SM1 = "Count Back Error."
            SM2 = "Not all the Lines in the Tie Break / Run Off could be resolved with use of Count Back. Please fill in the remaining manually." & vbCrLf & vbCrLf
            SM3 = "Please refer to the Documentation, chapter called 'Count Back - Count Back limitations'"
            MessageBox.Show(SM2 & SM3, SM1, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        ' The reordered group is saved to the class and then to the competition file before the
        ' panel is rebuilt from it.
        WriteTB1TB2ToClass()
        M3.WriteCompFile(M12.sp_CompFileName)
        LoadTieBreak(xPanel)             'reload TB to formPanel
    End Sub

    ''' <summary>
    ''' Ranks GroupSize units by their level-1 counts and breaks ties recursively on later levels.
    ''' For example, with 1st-place counts A=2, B=3, C=2, D=1, the order becomes B, A, C, D. B is
    ''' decided. A and C recurse on 2nd places (A=1, C=2), which gives C then A. D is decided at the
    ''' end, so all four are placed.
    ''' </summary>
    Private Sub ResolveTBWithCB(ByVal GroupStart As Integer, ByVal GroupSize As Integer, ByRef orgTeamName() As String, ByRef Done() As Boolean, ByVal orgNumXPos(,) As Integer)

        Dim PlsRace As Integer = 0
        Dim Pls, GroupNum As Integer
        Dim Level As Integer = GroupStart
        Dim NxLevels As Integer = orgNumXPos.GetUpperBound(0)
        Dim SM2, SM1 As String
        Dim NumXPos() As Integer
        Dim TeamName() As String
        Dim MatchTeamName() As String
        ReDim NumXPos(GroupSize)
        ReDim TeamName(GroupSize)

        ' A group smaller than two only shows a message and then continues.
        If GroupSize < 2 Then MsgBox("Internal Error")

        For Pls = 1 To GroupSize
            TeamName(Pls) = orgTeamName(Pls)
            NumXPos(Pls) = orgNumXPos(1, Pls)
        Next

        ' After sorting, NumXPos is in descending order, so later comparisons only see "greater"
        ' or "equal".
        CountBackSort(GroupSize, NumXPos, TeamName)

        For Pls = 1 To GroupSize - 1
            ' A unit is decided only when its count differs from both neighbours. The first unit
            ' needs only to beat the next one.
            If NumXPos(Pls) > NumXPos(Pls + 1) Then 'IF NR1 HAVE BETTER PLACES THAN NR2, THEN SET PLS as DONE
                'THEN LUCKY WINNER, BUT WE MUST CHECK THAT WE DID NOT JUMPED OVER A GROUP OF TPI, THEN DO NOT SET AS done
                If Pls = 1 Then
                    Done(Pls) = True
                Else
                    If NumXPos(Pls) < NumXPos(Pls - 1) Then 'Best pos of pls is LOWER than best pos of pls-1, then this is a good marker of jump, can happen at GroupStart (1st count)
                        Done(Pls) = True
                    End If
                End If
            ElseIf NumXPos(Pls) = NumXPos(Pls + 1) Then 'IF NR1 OG NR2 HAS SAME BEST POS, THEN RECURSIVE TEST

                If NxLevels > 1 Then
                    Dim FirstPls, SizeMatch, Mtc As Integer
                    FirstPls = Pls
                    SizeMatch = 0
                    ' This collects the whole run of equal counts. Pls is advanced inside the For
                    ' loop, so the loop's Next moves past the run.
                    While Pls <= GroupSize - 1 AndAlso NumXPos(Pls) = NumXPos(Pls + 1)  'IN GROUP OF TPI WITH SAME POS IN LEVEL 1
                        SizeMatch += 1
                        ReDim Preserve MatchTeamName(SizeMatch)
                        MatchTeamName(SizeMatch) = TeamName(Pls)
                        Pls = Pls + 1
                    End While

                    SizeMatch = SizeMatch + 1
                    ReDim Preserve MatchTeamName(SizeMatch)
                    MatchTeamName(SizeMatch) = TeamName(Pls)

                    Dim Done2(SizeMatch) As Boolean
                    ' Levels 2..NxLevels are shifted down by one, so the recursive call ranks on
                    ' the next place as its level 1.
                    Dim numXPos2(NxLevels - 1, SizeMatch) As Integer
                    For Level = 2 To NxLevels                    'Need to get data from level2 and on
                        For Mtc = 1 To SizeMatch
                            ' Lookup is by name in orgTeamName, which still has the caller's order
                            ' because the sorted names are only copied back at the end.
                            numXPos2(Level - 1, Mtc) = FindLevelPos(Level, MatchTeamName(Mtc), orgTeamName, orgNumXPos)          'Pos of FirstPls in a later level
                        Next
                    Next


                    ResolveTBWithCB(FirstPls, SizeMatch, MatchTeamName, Done2, numXPos2)           'Recursive call with data from lvl1

                    ' The recursion's ordering and decided flags are written into the slots the
                    ' tied run occupied.
                    Dim count As Integer = 0
                    For GroupNum = FirstPls To FirstPls + SizeMatch - 1
                        count += 1
                        TeamName(GroupNum) = MatchTeamName(count)
                        Done(GroupNum) = Done2(count)
                    Next
                Else
                    ' With no further level, the tied units remain undecided. Pls is stepped past
                    ' the next unit.
                    Pls = Pls + 1
                End If
            Else
                ' This branch is reached only if NumXPos is not in descending order.
                SM1 = "Count Back Internal ERROR"
                SM2 = "Count Back Internal ERROR 2"
                MsgBox(SM2, vbCritical, SM1)
            End If
        Next
        ' The last unit is decided if it has fewer than the unit before it.
        If NumXPos(GroupSize) < NumXPos(GroupSize - 1) Then Done(GroupSize) = True

        For Pls = 1 To GroupSize
            orgTeamName(Pls) = TeamName(Pls)
        Next
    End Sub

    ''' <summary>
    ''' Returns the count at the given level for the unit whose name matches in orgTeamName. If
    ''' several names match, the last one wins. If no name matches, it returns 0.
    ''' </summary>
    Private Function FindLevelPos(ByVal Level As Integer, ByVal TeamName As String, ByVal orgTeamName() As String, ByVal orgNumXPos(,) As Integer) As Integer
        Dim xPls As Integer = 1
        Dim FindNumXPos As Integer

        While xPls <= orgTeamName.Length - 1
            If TeamName = orgTeamName(xPls) Then
                FindNumXPos = orgNumXPos(Level, xPls)
            End If
            xPls = xPls + 1
        End While
        Return FindNumXPos
    End Function

    ''' <summary>
    ''' Bubble sort into descending order of NumXPos, swapping Name alongside so each name keeps its
    ''' count. It repeats passes until one pass makes no swap.
    ''' </summary>
    Private Sub CountBackSort(ByVal NumToSort As Integer, ByRef NumXPos() As Integer, ByRef Name() As String)
        Dim Loop1 As Boolean = False
        Dim PlsPos As Integer
        Dim PlsName As String

        While Loop1 = False
            Loop1 = True
            For PlsPos = 1 To NumToSort - 1
                ' The strict comparison leaves equal counts in their existing order.
                If NumXPos(PlsPos) < NumXPos(PlsPos + 1) Then   'positions
                    Loop1 = False
                    PlsName = Name(PlsPos)
                    Name(PlsPos) = Name(PlsPos + 1)
                    Name(PlsPos + 1) = PlsName

                    Dim Pls, PLs2 As Integer
                    Pls = NumXPos(PlsPos)
                    PLs2 = NumXPos(PlsPos + 1)
                    NumXPos(PlsPos) = PLs2
                    NumXPos(PlsPos + 1) = Pls
                End If
            Next
        End While
    End Sub

#End Region
#End Region

    Private Sub PrintCountBackInfo(ByVal Type As String, ByVal NumLinesToUse As Integer, ByVal NumXPositions(,,) As Integer)

    End Sub
End Class
