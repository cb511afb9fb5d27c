' Manages tie-breaks for the last session of an event: finding lines whose totals are equal,
' taking the user's tie-break positions from per-line combo boxes, and rewriting the stored and
' displayed positions. A combo-box change is accepted only while the box has focus and only once
' per focus; it is checked against other lines with the same label value, stored in Comp.TBeFPos,
' and then CheckTBeFColumns renumbers or clears each group before the competition file is written.
' CheckForTBeF recomputes the tie groups from the totals and returns old and new group signatures
' as strings. ResolveTBWithCB0 orders a group by its first-level positions and recurses into later
' levels to break remaining ties.
Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Counts ResolveTBWithCB0 calls, recursive ones included, for the trace text that method
    ''' builds.
    ''' </summary>
    Private TMPCallNum As Integer
    ''' <summary>
    ''' Scroll offsets saved before the panel is redrawn and restored afterwards, so the user keeps
    ''' their place after choosing a tie-break position.
    ''' </summary>
    Private xHScrollPos As Integer
    Private xVScrollPos As Integer
    ''' <summary>
    ''' Indexed by line number from 1; the change handler converts the sender's Name to that index,
    ''' so each box's Name must be its index written as digits.
    ''' </summary>
    Private cbox_TBeF() As ComboBox
    Private lbl_TBeF() As Label
    ''' <summary>
    ''' Gate for the change handler: set on GotFocus, cleared on LostFocus and by the handler
    ''' itself, so Text changes made in code do not rerun it.
    ''' </summary>
    Private cbox_TBeF_ExecuteCode As Boolean
    Private X7 As Integer
    Private X8 As Integer

#Region "Functions"
    ''' <summary>
    ''' orgNumXPos(level, k) holds team k's position at each level, and orgTeamName is reordered in
    ''' place to match the sorted order. Done(k) becomes True for slots whose place is settled.
    ''' Arrays are 1-based, and GroupSize is expected to be at least 2.
    ''' </summary>
    Private Sub ResolveTBWithCB0(ByVal GroupStart As Integer, ByVal GroupSize As Integer, ByRef orgTeamName() As String, ByRef Done() As Boolean, ByVal orgNumXPos(,) As Integer)

        'This function is called as part of the OSS recursion.
        'It simply insures that Count Back is not called when there a 2-way TBs caused by 'double gts'.

        Dim z As Integer
        Dim Tmp_GroupSize As Integer
        Dim Tmp_GroupStart As Integer
        Dim NumXLevels As Integer
        Dim tmpDone() As Boolean
        Dim TMPCountBackXPos(,) As Integer
        Dim tmpTeamName() As String
        Dim sp As String

        TMPCallNum = TMPCallNum + 1
        sp = sp + "Call Number = " & TMPCallNum & vbCrLf

        sp = sp + "Group Start = " & GroupStart & vbCrLf
        sp = sp + "Group Size = " & GroupSize & vbCrLf


        For x1 As Integer = 1 To GroupSize
            sp = sp + "Input TPI name (" & x1 & ") = " & orgTeamName(x1) & vbCrLf
            sp = sp + "Input Num " & TMPCallNum & " Positions (" & x1 & ") = " & orgNumXPos(1, x1) & vbCrLf
            sp = sp + vbCrLf
        Next
        'Now Run the normal CountBack code, except place constraints on the count back group
        'in that we don't want to start TBeF until all regular TBs are resolved.

        Dim temp_XPos() As Integer
        Dim tmp_TeamName() As String

        Tmp_GroupSize = 0
        Tmp_GroupStart = GroupStart
        ' Index 0 of the first dimension is unused, so the upper bound equals the number of
        ' levels.
        NumXLevels = UBound(orgNumXPos, 1)

        ReDim temp_XPos(GroupSize)
        ReDim tmp_TeamName(GroupSize)
        If GroupSize < 2 Then MsgBox("Internal Error")

        'Create the temps to pass to CountBackSort
        For i As Integer = 1 To GroupSize
            tmp_TeamName(i) = orgTeamName(i)
            ' Only level 1 is sorted here; later levels are consulted only for members that are
            ' still tied.
            temp_XPos(i) = orgNumXPos(1, i)
        Next
        'First, Sort the order of finish and place all TBs in their order of finish.
        CountBackSort(GroupSize, temp_XPos, tmp_TeamName)


        'Now, put any teams that did not tie together back into their correct positions
        For i As Integer = 1 To GroupSize - 1
            ' The loop expects CountBackSort to leave the values non-increasing; a rising pair
            ' goes to the error message below.
            If temp_XPos(i) > temp_XPos(i + 1) Then 'not a tie
                If i = 1 Then
                    Done(i) = True
                Else
                    ' A middle member is settled only when it differs from both neighbours, e.g.
                    ' values 9,7,7: slot 1 is settled, while slots 2 and 3 form a tie.
                    If temp_XPos(i) < temp_XPos(i - 1) Then
                        Done(i) = True
                    End If
                End If
            ElseIf temp_XPos(i) = temp_XPos(i + 1) Then
                ' With more than one level, a tie is broken by recursing on the next level; with
                ' one level, the tied members keep Done False.
                If NumXLevels > 1 Then
                    'Resolve a tie....
                    Dim TieGroupStart As Integer
                    TieGroupStart = i

                    'How big is the Tie?....
                    Dim TieGroupSize As Integer
                    TieGroupSize = 0
                    ' Advancing i here means the For loop continues after the tie run. Example:
                    ' values 9,7,7,7,5 at i=2 collect slots 2 and 3, leave i=4, and the tie gets
                    ' slot 4 as well (size 3); the loop then ends, and slot 5 is settled by the
                    ' final check below.
                    While i <= GroupSize - 1 AndAlso temp_XPos(i) = temp_XPos(i + 1)
                        TieGroupSize = TieGroupSize + 1
                        ReDim Preserve tmpTeamName(TieGroupSize)
                        tmpTeamName(TieGroupSize) = tmp_TeamName(i)
                        i = i + 1
                    End While
                    'Add the last TB
                    TieGroupSize = TieGroupSize + 1
                    ReDim Preserve tmpTeamName(TieGroupSize)
                    tmpTeamName(TieGroupSize) = tmp_TeamName(i)

                    'Find X(s+1) positions for TB Group...
                    ReDim tmpDone(TieGroupSize)
                    ' Level S of the sub-problem is level S+1 of this one, so each recursive call
                    ' has one level fewer; recursion stops when the one-level branch is reached.
                    ReDim TMPCountBackXPos(NumXLevels - 1, TieGroupSize)
                    For S As Integer = 1 To NumXLevels - 1
                        For T As Integer = 1 To TieGroupSize
                            ' The later-level position is looked up by team name, not by slot,
                            ' because sorting has moved the names away from their original
                            ' columns.
                            TMPCountBackXPos(S, T) = FindLevelPos(S + 1, tmpTeamName(T), orgTeamName, orgNumXPos)
                        Next
                    Next
                    ResolveTBWithCB0(TieGroupStart, TieGroupSize, tmpTeamName, tmpDone, TMPCountBackXPos)

                    'Place Resolved Tie Group Back in correct place in temp
                    Dim A As Integer
                    A = 0
                    ' Copies the resolved order and settled flags back into the slots where the
                    ' tie run began.
                    For z = TieGroupStart To TieGroupStart + TieGroupSize - 1
                        A = A + 1
                        tmp_TeamName(z) = tmpTeamName(A)
                        Done(z) = tmpDone(A)
                    Next

                Else 'Only one level, CB0 style.
                    ' Skips the partner of the pair so that the next comparison starts after it.
                    i = i + 1 'Just go to next team.
                End If
            Else
                MsgBox("Count Back Internal ERROR 2", MsgBoxStyle.Critical, "Count Back Internal ERROR")
            End If

        Next

        ' The last slot is never the first member of a pair inside the loop, so it is settled here
        ' when it is below its predecessor.
        If temp_XPos(GroupSize) < temp_XPos(GroupSize - 1) Then
            Done(GroupSize) = True
        End If
        'Place back in correct order in original and in order of finishes
        For i As Integer = 1 To GroupSize
            ' Only the new order is returned to the caller; the sorted position values stay local.
            orgTeamName(i) = tmp_TeamName(i)
        Next

    End Sub
    ''' <summary>
    ''' Fills tmpTBeFGroup with a group number per line (0 means no tie) by comparing totals. OldSig
    ''' is the stored group numbers joined into one string, and NewSig is the recomputed ones, so a
    ''' caller can compare the two strings to detect a change in the tie structure.
    ''' </summary>
    Private Sub CheckForTBeF(ByVal S As Integer, ByVal H As Integer, ByRef OldSig As String, ByRef NewSig As String, ByRef tmpTBeFGroup() As Integer)

        If tp_FormsTestOSS Then LogActiveSubOSS(True, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, S, H)

        Dim NumGroups As Integer
        Dim i As Integer
        Dim j As Integer
        Dim CountForLoop As Boolean
        Dim FLC As Integer
        Dim GotAnotherTB As Boolean
        Dim Keeplooking As Boolean
        Dim WhichX As Integer
        Dim TotDif As Integer

        Keeplooking = False

        Dim Resolved() As Boolean
        ReDim Resolved(Comp.OssNumLines(S, H))
        TotDif = X7 + X8
        Dim NumTBeFGroupMembers() As Integer
        ReDim NumTBeFGroupMembers(Comp.OssNumLines(S, H))
        Dim tmpTotal() As Double
        ReDim tmpTotal(Comp.OssNumLines(S, H))
        Dim tmpNumXPos() As Integer
        ReDim tmpNumXPos(Comp.OssNumLines(S, H))

        If Not Comp.isLastOverallSession(S) Then
            'INTERNAL ERROR! There should not be a TBeF unless this is the last session of the event!
            MsgBox("Invalid call to 'CheckForTBeF'! This is NOT an ending Final!")
        End If

        OldSig = ""
        For i = 1 To Comp.OssNumLines(S, H)
            OldSig = OldSig & M4.GPC_StrToInt(Comp.TBeFGroup(H, i))
        Next

        ' Uses the GT value instead of the total when the session has one.
        For i = 1 To Comp.OssNumLines(S, H)
            If Not Comp.hasGT(S) Then
                tmpTotal(i) = M4.GPC_StrToDbl(Comp.OssTotal(S, H, i))
            Else
                tmpTotal(i) = M4.GPC_StrToDbl(Comp.OssGT(S, H, i))
            End If
        Next


        'Reset temp variables.....
        NumGroups = 0
        For i = 1 To Comp.OssNumLines(S, H)
            tmpTBeFGroup(i) = 0
        Next

        'List Order of finish and Save to OrderOfFinish
        For i = 1 To Comp.OssNumLines(S, H)
            CountForLoop = False
            FLC = 0
            If tmpTBeFGroup(i) = 0 Then 'This input number x position has not been grouped yet
                For j = 1 To Comp.OssNumLines(S, H)
                    If tmpTotal(i) = tmpTotal(j) Then
                        FLC = FLC + 1
                        Select Case FLC
                            Case 1
                                'Don't do anything this time.
                            Case 2
                                'Two teams are having a tiebreak.
                                NumGroups = NumGroups + 1
                                tmpTBeFGroup(i) = NumGroups
                                tmpTBeFGroup(j) = NumGroups
                            Case Is > 2
                                'The two or more teams are already having a tie break.
                                tmpTBeFGroup(j) = NumGroups
                        End Select
                    End If
                Next
            End If
        Next
        NewSig = ""
        For i = 1 To Comp.OssNumLines(S, H)
            NewSig = NewSig & tmpTBeFGroup(i)
        Next
        If tp_FormsTestOSS Then LogActiveSubOSS(False, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, S, H)

    End Sub
    ''' <summary>
    ''' Validates and stores one tie-break position, then re-derives the positions of every line and
    ''' saves the competition file.
    ''' </summary>
    Private Sub Handler_cbox_TBeF_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs)


        If cbox_TBeF_ExecuteCode = False Then Exit Sub 'Only Execute one time!
        cbox_TBeF_ExecuteCode = False

        Dim i As Integer
        Dim i0, hi0 As Integer
        Dim cS, cH As Integer
        Dim NewTBPosNum As Integer
        Dim tmp As Integer
        Dim NewCurTest As Integer
        Dim PrevCurTest As Integer

        ' The box's Name is its line index.
        i0 = CInt(CType(Sender, ComboBox).Name)

        cS = CurrentlyDisplayedSession
        cH = CurrentlyDisplayedHeat

        hi0 = i0

        'Find out if the current value of the selected TBPos combobox
        'is already being used up in the list.....
        If cbox_TBeF(i0).Text = "" Then GoTo SkipSection1
        NewCurTest = M4.GPC_StrToInt(lbl_TBeF(i0).Text)
        NewTBPosNum = M4.GPC_StrToInt(cbox_TBeF(i0).Text)
        For i = 1 To Comp.OssNumLines(cS, cH)
            ' A clash counts only among lines whose labels carry the same number. The box reverts
            ' to the stored value and nothing is saved; the flag is already cleared, so the revert
            ' does not re-enter.
            If hi0 <> i And NewCurTest = M4.GPC_StrToInt(lbl_TBeF(i).Text) And NewTBPosNum = M4.GPC_StrToInt(cbox_TBeF(i).Text) Then
                cbox_TBeF(i0).Text = Comp.TBeFPos(cH, i0)
                MsgBox("The position " & NewTBPosNum & " is already in use!")
                Exit Sub
            End If
        Next i


SkipSection1:
        pnl_FormData.SuspendLayout()

        xHScrollPos = pnl_FormDataInfo.AutoScrollPosition.X
        xVScrollPos = pnl_FormDataInfo.AutoScrollPosition.Y
        Comp.TBeFPos(cH, i0) = cbox_TBeF(i0).Text
        RegistrateTBeFUserInput()
        CheckTBeFColumns(cS, cH)
        ' AutoScrollPosition reads back negative offsets but must be set with positive ones, hence
        ' Math.Abs.
        pnl_FormDataInfo.AutoScrollPosition = New Point(Math.Abs(xHScrollPos), Math.Abs(xVScrollPos))


        pnl_FormData.ResumeLayout()

        ' The file is written after every accepted change.
        WriteCompFile(sp_CompFileName)

    End Sub
    ''' <summary>
    ''' Reports whether the tie-break positions of tied lines are all empty, all filled or mixed.
    ''' Example: two tied lines with positions "1" and "" give False, False and True for none, all
    ''' and some. With no tied lines at all, the none and all flags both stay True and the some flag
    ''' becomes False.
    ''' </summary>
    Private Sub GetTBeFInfo(ByVal cS As Integer, ByVal cH As Integer, ByRef NonTBeFPopulated As Boolean, ByRef SomeTBeFPopulated As Boolean, ByRef AllTBeFPopulated As Boolean)

        Dim i, y, TMP_TBeFGroupSize As Integer
        Dim CurTBeFGroup As Integer

        Dim TBeFGroupPopulated() As Boolean
        Dim TBeFGroupNoPos() As Boolean

        ' These consistency checks run only when tpAutoTest is set.
        If tpAutoTest Then
            If Not Comp.isLastOverallSession(cS) Then 'NOT A TBeF finalists
                MsgBox("GetTBeFInfo is called. but this is not an Ending Final!", MsgBoxStyle.Critical, "Internal Error in GetTBeFInfo")
                If Not Comp.TBeF(cH) Then MsgBox("GetTBeFInfo is called. but this Ending Final's heat has no TBeF!", MsgBoxStyle.Critical, "Internal Error in GetTBeFInfo")
            End If
        End If

        'Initialize
        NonTBeFPopulated = True
        AllTBeFPopulated = True
        SomeTBeFPopulated = True

        'Determine if all, none, or some of the TBeF stuff is already filled in.
        For i = 1 To Comp.OssNumLines(cS, cH)
            If M4.GPC_StrToInt(Comp.TBeFGroup(cH, i)) > 0 Then
                If Comp.TBeFPos(cH, i) <> "" Then NonTBeFPopulated = False
                If Comp.TBeFPos(cH, i) = "" Then AllTBeFPopulated = False
            End If
        Next
        If NonTBeFPopulated = True Or AllTBeFPopulated = True Then SomeTBeFPopulated = False

    End Sub
    ''' <summary>
    ''' Classifies each tie group as fully, partly or not populated with tie-break positions, then
    ''' renumbers the members of a full group, clears the positions of a partial group and leaves an
    ''' empty group alone.
    ''' </summary>
    Private Sub CheckTBeFColumns(ByVal cS As Integer, ByVal cH As Integer)


        Dim i As Integer
        Dim y As Integer
        Dim NumGroups As Integer
        Dim TmpTeamPosition As Integer
        Dim CurTBeFGroup As Integer
        Dim TotalTBeFCategories As Integer
        Dim PopulateTBeFGroup As Boolean
        Dim TBeFGroupPopulated() As Boolean
        Dim TBeFGroupPartial() As Boolean
        Dim TBeFGroupNoPos() As Boolean
        Dim tmpTBeFGroup() As String
        Dim tmpTBeFPos() As String
        Dim tmpTBeFStartPos() As String
        Dim TmpValueFound As Boolean
        Dim TmpLayer As Integer
        Dim TmpLine As Integer
        Dim TmpXPos As Integer
        Dim TBeFGT_X7 As Integer
        Dim TBeFGT_X8 As Integer
        Dim TMP_TBSize As Integer

        If tpAutoTest Then
            If Not Comp.isLastOverallSession(cS) Then 'NOT A TBeF finalists
                MsgBox("CheckTBeFColumns is called. but this is not an Ending Final!", MsgBoxStyle.Critical, "Internal Error in CheckTBeFColumns")
                If Not Comp.TBeF(cH) Then MsgBox("CheckTBeFColumns is called. but this Ending Final's heat has no TBeF!", MsgBoxStyle.Critical, "Internal Error in CheckTBeFColumns")
            End If
        End If

        Dim NonTBeFPopulated As Boolean
        Dim AllTBeFPopulated As Boolean
        Dim SomeTBeFPopulated As Boolean
        If cS = CurrentlyDisplayedSession And cH = CurrentlyDisplayedHeat Then GetTBeFInfo(cS, cH, NonTBeFPopulated, SomeTBeFPopulated, AllTBeFPopulated)

        'Test Populate Group Members (should be!)
        FillInPositions(cS, cH)


        'Find the highest TBeFGroupNumber.....
        TotalTBeFCategories = 0
        ' Groups are taken to be numbered from 1 up to the highest value found; the flag arrays
        ' are sized to that value.
        For i = 1 To Comp.OssNumLines(cS, cH)
            If M4.GPC_StrToInt(Comp.TBeFGroup(cH, i)) > 0 AndAlso TotalTBeFCategories < M4.GPC_StrToInt(Comp.TBeFGroup(cH, i)) Then
                TotalTBeFCategories = M4.GPC_StrToInt(Comp.TBeFGroup(cH, i))
            End If
        Next

        ReDim TBeFGroupPopulated(TotalTBeFCategories)
        ReDim TBeFGroupPartial(TotalTBeFCategories)
        ReDim TBeFGroupNoPos(TotalTBeFCategories)


        'TEST for correct positions....
        For CurTBeFGroup = 1 To TotalTBeFCategories

            TBeFGroupPopulated(CurTBeFGroup) = True
            TBeFGroupPartial(CurTBeFGroup) = True
            TBeFGroupNoPos(CurTBeFGroup) = True

            For i = 1 To Comp.OssNumLines(cS, cH)
                If M4.GPC_StrToInt(Comp.TBeFGroup(cH, i)) = CurTBeFGroup Then

                    For y = 1 To Comp.OssNumLines(cS, cH)
                        If M4.GPC_StrToInt(Comp.TBeFGroup(cH, y)) = CurTBeFGroup And Comp.TBeFPos(cH, y) = "" Then
                            TBeFGroupPopulated(CurTBeFGroup) = False
                        End If
                        If M4.GPC_StrToInt(Comp.TBeFGroup(cH, y)) = CurTBeFGroup And Comp.TBeFPos(cH, y) <> "" Then
                            TBeFGroupNoPos(CurTBeFGroup) = False
                        End If
                    Next y

                    ' A group counts as partial only when it is neither full nor empty. A number
                    ' with no members keeps all three flags True and is skipped below as having no
                    ' positions.
                    If TBeFGroupPopulated(CurTBeFGroup) Or TBeFGroupNoPos(CurTBeFGroup) Then TBeFGroupPartial(CurTBeFGroup) = False

                End If
            Next i
        Next CurTBeFGroup


        'Fix Positions
        ReDim tmpTBeFPos(Comp.OssNumLines(cS, cH))
        ReDim tmpTBeFGroup(Comp.OssNumLines(cS, cH))
        ReDim tmpTBeFStartPos(Comp.OssNumLines(cS, cH))


        ' Snapshot taken before any OssPos is overwritten, so renumbering reads the original
        ' starting positions.
        For i = 1 To Comp.OssNumLines(cS, cH)
            tmpTBeFPos(i) = Comp.TBeFPos(cH, i)
            tmpTBeFGroup(i) = Comp.TBeFGroup(cH, i)
            tmpTBeFStartPos(i) = Comp.OssPos(cS, cH, i)
        Next
        For CurTBeFGroup = 1 To TotalTBeFCategories

            If TBeFGroupNoPos(CurTBeFGroup) Then Continue For

            ' Until every member has a tie-break position, the positions of all members are
            ' blanked, both stored and on screen.
            If TBeFGroupPartial(CurTBeFGroup) Then
                For i = 1 To Comp.OssNumLines(cS, cH)
                    If IsNumeric(Comp.TBeFGroup(cH, i)) AndAlso M4.GPC_StrToInt(Comp.TBeFGroup(cH, i)) = CurTBeFGroup Then
                        'This is a TBeF Group Member.  Clear its position.
                        Comp.OssPos(cS, cH, i) = ""
                        If cS = CurrentlyDisplayedSession And cH = CurrentlyDisplayedHeat Then tbox_Pos(i).Text = ""
                    End If
                Next i
            ElseIf TBeFGroupPopulated(CurTBeFGroup) Then
                'Every member of this TBeF Group has a position:
                'renumber the members in the order of their TBeF positions.
                For i = 1 To Comp.OssNumLines(cS, cH)
                    If CStr(CurTBeFGroup) = tmpTBeFGroup(i) Then
                        TmpLayer = 1
                        ' The pass repeats for each member, and the last member's start position
                        ' from the snapshot decides the final numbers; when the members share a
                        ' start position, the passes agree. CInt raises an exception if that
                        ' position is not numeric.
                        TmpTeamPosition = CInt(tmpTBeFStartPos(i))
                        ' Each y step looks for the member whose tie-break position equals
                        ' TmpLayer. Example: start 4 with positions "2" and "1" gives 4 to the
                        ' member holding "1" and 5 to the member holding "2". Matching is by
                        ' string, and a gap such as 1,3 stops the numbering at the gap.
                        For y = 1 To Comp.OssNumLines(cS, cH)
                            For TmpLine = 1 To Comp.OssNumLines(cS, cH)
                                If tmpTBeFGroup(TmpLine) = CStr(CurTBeFGroup) And tmpTBeFPos(TmpLine) = CStr(TmpLayer) Then
                                    Comp.OssPos(cS, cH, TmpLine) = CStr(TmpTeamPosition)
                                    If cS = CurrentlyDisplayedSession And cH = CurrentlyDisplayedHeat Then tbox_Pos(TmpLine).Text = CStr(TmpTeamPosition)
                                    TmpLayer = TmpLayer + 1
                                    TmpTeamPosition = TmpTeamPosition + 1
                                    Exit For
                                End If
                            Next TmpLine
                        Next y
                    End If
                Next i
            End If
        Next CurTBeFGroup

        ' Saves the renumbered positions.
        WriteCompFile(sp_CompFileName)

    End Sub
    ''' <summary>
    ''' Arms the change handler for one selection while this box has focus.
    ''' </summary>
    Private Sub Handler_cbox_TBF_GotFocus(ByVal Sender As Object, ByVal e As System.EventArgs)
        cbox_TBeF_ExecuteCode = True
    End Sub
    ''' <summary>
    ''' Disarms the handler so changes made while the box is not focused are ignored.
    ''' </summary>
    Private Sub Handler_cbox_TBF_LostFocus(ByVal Sender As Object, ByVal e As System.EventArgs)
        cbox_TBeF_ExecuteCode = False
    End Sub
#End Region

End Class
