' Finds ties in session rankings and builds a panel for each of panels 1 and 2 where the user
' assigns run-off positions to the tied units. CalculateTieBreaks scans the ranked points of a
' session. It records each qualifying tie group in the TB_ arrays and saves the competition file.
' BuildTieBreakPanel then creates one column of controls per group from those arrays. Each
' position combo is named "panel.group.member" so that the SelectedIndexChanged handler can
' recover its indices, write the choice back to TB_Pos and save again. CalculateTieBreaks must run
' before BuildTieBreakPanel for the same panel, and panel 1 must be built before panel 2, whose
' build carries panel 1's controls over.
Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form
#Region "Form Designer Members"

#End Region
#Region "Class Variables"
    ''' <summary>
    ''' Counts every control added to a tie-break panel; each Controls.Add in BuildTieBreakPanel
    ''' increments it, and nothing here resets it.
    ''' </summary>
    Dim NumAdds As Integer
    ''' <summary>
    ''' Indexed (panel, group); holds the group title produced by BuildTBGTitle.
    ''' </summary>
    Dim TB_GroupDescription(,) As String
    ''' <summary>
    ''' Indexed (panel, group, member); holds the chosen position as text, with "" meaning no
    ''' position has been picked yet.
    ''' </summary>
    Dim TB_Pos(,,) As String
    ''' <summary>
    ''' This and the following control arrays are indexed by panel first (sized 0 to 2, only 1 and 2
    ''' used), then by group and member, each counted from 1. BuildTieBreakPanel re-dimensions them.
    ''' </summary>
    Dim lbl_TBG_Status(,) As Label
    Dim lbl_TBG_Title(,) As Label
    Dim cbox_TB_Pos(,,) As ComboBox
    Dim lbl_TB_Name(,,) As Label
    Dim lbl_TB_Points(,,) As Label
    Dim btn_TieBreakOK2(,) As Button
    ''' <summary>
    ''' One header control per panel index.
    ''' </summary>
    Dim btn_TieBreakPrint() As Button
    Dim lbl_TieBreak1() As Label
    Dim lbl_TieBreak2() As Label
    Dim lbl_TB_Status() As Label
    ''' <summary>
    ''' Gate for the SelectedIndexChanged handler; GotFocus sets it and LostFocus clears it.
    ''' </summary>
    Dim cbox_TieBreakPosition_ExecuteCode As Boolean
    ''' <summary>
    ''' In this file X1 and Y1 place the header labels, Z1 is their font size and Z3 is the font
    ''' size of the group and member controls.
    ''' </summary>
    Dim X1 As Integer
    Dim Y1 As Integer
    Dim Z1 As Integer
    Dim Z3 As Integer
#End Region

    ''' <summary>
    ''' Rows 1 to MaxUsedTPIs of SesPreResUnitID and SesPreResPoints are read in rank order for
    ''' session S. Each array gets one extra slot so the scan below can safely read position X + 1.
    ''' </summary>
    Private Sub CalculateTieBreaks(ByVal xPanel As Integer, ByVal S As Integer)
        'Find how many and where are the Tie Breaks based on SesPreResUnitID and SesPreResPoints
        Dim UnsortedNames(Comp.MaxUsedTPIs() + 1) As String
        Dim UnsortedPoints(Comp.MaxUsedTPIs() + 1) As Double
        Dim UnsortedHeat(Comp.MaxUsedTPIs() + 1) As Integer
        Dim UnsortedIsLowerFinalCandidate(Comp.MaxUsedTPIs() + 1) As Boolean
        Dim UnsortedIsLowerFinalCandidateNotFromU1F(Comp.MaxUsedTPIs() + 1) As Boolean
        Dim X As Integer
        Dim NoU1And2F As Integer
        Dim J As Integer
        Dim TBMembers As Integer
        Dim i As Integer
        Dim k As Integer
        Dim TB_Occured As Boolean
        Dim NextSession As Integer
        Dim SessionHeat As Integer
        Dim NumHeats As Integer
        Dim NumLines As Integer
        Dim Line As Integer
        ' The first rows, as many as the lines in all heats of session S+1, are tagged with the
        ' heat they go on to and flagged as candidates. For example, 2 heats of 6 lines tag rows 1
        ' to 12.
        NextSession = S + 1
        X = 0
        NumHeats = Comp.OssNumHeats(NextSession)
        For SessionHeat = 1 To NumHeats
            NumLines = Comp.OssNumLines(NextSession, SessionHeat)
            For Line = 1 To NumLines
                X = X + 1
                UnsortedNames(X) = SesPreResUnitID(S, X)
                UnsortedPoints(X) = SesPreResPoints(S, X)
                UnsortedHeat(X) = SessionHeat
                UnsortedIsLowerFinalCandidate(X) = True
            Next Line
        Next SessionHeat
        ' Rows that do not advance are flagged False. After the heat loop, SessionHeat has passed
        ' NumHeats by one, so all these rows share a heat number no real heat uses; a tie across
        ' the cut therefore always has differing heats.
        For X = Comp.OssNumTPI(NextSession) + 1 To Comp.OssNumTPI(S)
            UnsortedNames(X) = SesPreResUnitID(S, X)
            UnsortedPoints(X) = SesPreResPoints(S, X)
            UnsortedHeat(X) = SessionHeat
            UnsortedIsLowerFinalCandidate(X) = False
        Next X
        NoU1And2F = X - 1
        ' With lower finals, panel 1, one semifinal and the last session, rows after the lines of
        ' heats 1 and 2 of the last final are re-tagged with heats 3 onward. For example, with 6
        ' lines in each of heats 1 and 2, row 13 starts heat 3. These rows are marked as
        ' lower-final candidates not coming from heat 1.
        If Comp.LowerFinals And xPanel = 1 And Comp.NumSemiFinals = 1 And S = Comp.NumSessions Then
            'Add the candidates from the U2F to also fight in the L2F in a Tie Break
            X = Comp.OssNumLines(Comp.LastFinal, 1) + Comp.OssNumLines(Comp.LastFinal, 2)
            For SessionHeat = 3 To Comp.OssNumHeats(Comp.LastFinal)
                NumLines = Comp.OssNumLines(Comp.LastFinal, SessionHeat)
                For Line = 1 To NumLines
                    X = X + 1
                    UnsortedHeat(X) = SessionHeat
                    UnsortedIsLowerFinalCandidateNotFromU1F(X) = True
                Next Line
            Next SessionHeat
        End If
        ' For panel 2 after the last session, the candidate flags are cleared, and only the rows
        ' filling the first NumUpperFinals heats of the next session are set again.
        If Comp.LowerFinals And xPanel = 2 And S = Comp.NumSessions + 1 Then
            'Add the candidates from the U1F to also fight in the L2F in a Tie Break
            X = 0
            Array.Clear(UnsortedIsLowerFinalCandidate, 0, UnsortedIsLowerFinalCandidate.Length)
            For SessionHeat = 1 To Comp.NumUpperFinals
                NumLines = Comp.OssNumLines(NextSession, SessionHeat)
                For Line = 1 To NumLines
                    X = X + 1
                    UnsortedIsLowerFinalCandidate(X) = True
                Next Line
            Next SessionHeat
            NoU1And2F = X
        End If
        TB_NumGroups(xPanel) = 0
        ' Each run of equal points spans rows i to k. X is pushed to k so the For loop resumes
        ' after the run. For example, points 10, 8, 8, 8, 5 give i = 2 and k = 4, a group of 3.
        For X = 1 To Comp.MaxUsedTPIs() - 1
            If UnsortedPoints(X) = UnsortedPoints(X + 1) Then
                i = X
                ' Both sides of And are always evaluated, so the last pass reads
                ' UnsortedPoints(MaxUsedTPIs + 1), which exists because of the extra slot.
                Do While UnsortedPoints(X) = UnsortedPoints(X + 1) And (X <= Comp.MaxUsedTPIs() - 1)
                    X = X + 1
                Loop
                k = X
                TB_Occured = False
                ' A tie only matters if its first and last members are tagged with different heats
                ' and the first member is a candidate, or, in lower-final panel 1, is a candidate
                ' not coming from heat 1.
                If UnsortedHeat(i) <> UnsortedHeat(k) AndAlso (UnsortedIsLowerFinalCandidate(i) Or (Comp.LowerFinals And xPanel = 1 And UnsortedIsLowerFinalCandidateNotFromU1F(i))) Then
                    Select Case xPanel
                        Case 1
                            'Session
                            If UnsortedIsLowerFinalCandidate(i) And Not UnsortedIsLowerFinalCandidate(k) Then
                                TB_Occured = True
                            End If
                            If Comp.LowerFinals Then
                                If Not UnsortedIsLowerFinalCandidate(i) Then
                                    TB_Occured = True
                                End If
                            End If
                        Case 2
                            'Pre Result
                            TB_Occured = True
                        Case Else
                            ' Any other panel number only shows the message; no group is recorded.
                            Call MsgBox("Invalid value for xPanel: " & CStr(xPanel))
                    End Select
                End If
                If TB_Occured Then
                    TB_NumGroups(xPanel) = TB_NumGroups(xPanel) + 1
                    ' Storage is grown before writing. Every member slot of the new group is then
                    ' blanked so that entries left by a larger earlier group do not survive.
                    Call ReDimPreserveTBArrays(TB_NumGroups(xPanel), k - i + 1)
                    TB_NumTPIinGroups(xPanel, TB_NumGroups(xPanel)) = k - i + 1
                    For J = 1 To TB_UnitID.GetUpperBound(2)
                        TB_UnitID(xPanel, TB_NumGroups(xPanel), J) = Nothing
                        TB_Pos(xPanel, TB_NumGroups(xPanel), J) = Nothing
                    Next J
                    ' The title is built from the heats of the group's first and last members.
                    TB_GroupDescription(xPanel, TB_NumGroups(xPanel)) = BuildTBGTitle(xPanel, UnsortedHeat(i), UnsortedHeat(k))
                    For TBMembers = 1 To k - i + 1
                        ' Members are copied in ranked order, from row i to row k; an empty TB_Pos
                        ' marks each as not yet placed.
                        TB_UnitID(xPanel, TB_NumGroups(xPanel), TBMembers) = UnsortedNames(i - 1 + TBMembers)
                        TB_Pos(xPanel, TB_NumGroups(xPanel), TBMembers) = ""
                    Next TBMembers
                End If
            End If
        Next X
        ' With no groups, any existing panel is disposed and TB_Exists is cleared. Otherwise the
        ' user is told once, however many groups were found.
        If TB_NumGroups(xPanel) = 0 Then
            TB_Exists(xPanel) = False
            If pnl_TB(xPanel) IsNot Nothing Then
                pnl_TB(xPanel).Dispose()
            End If
        Else
            TB_Exists(xPanel) = True
            Dim MBoxCaption As String
            Dim MBoxText1 As String
            Dim MBoxText2 As String
            MBoxCaption = "Tie Break / Run Off!"
            MBoxText1 = "There is a Tie Break / Run Off."
            MBoxText2 = "Please fill in the correct sequence or if Count Back is active they will be filled in automatically."
            Call MsgBox(MBoxText1 & vbCrLf & vbCrLf & MBoxText2, vbInformation, MBoxCaption)
        End If
        ' The TB data is saved to the competition file whether or not a tie occurred.
        Call WriteTB1TB2ToClass()
        Call WriteCompFile(sp_CompFileName)
    End Sub

    ''' <summary>
    ''' Builds the tie-break panel for xPanel from the arrays CalculateTieBreaks filled. Groups are
    ''' laid out side by side, each as a column of position combo, name and points rows.
    ''' </summary>
    Private Sub BuildTieBreakPanel(ByVal xPanel As Integer)
        'This routine creates a Tie Break Panel Dynamically
        Dim SessionPtr As Integer
        Dim GroupTitleSize As Integer
        Dim StatusSize As Integer
        Dim PosSize As Integer
        Dim NameSize As Integer
        Dim NameWidth As Integer
        Dim PointSize As Integer
        Dim PointWidth As Integer
        Dim RightLimit As Integer
        Dim ColumnGap As Integer
        Dim RowGap As Integer
        Dim TBGroup As Integer
        Dim TBMember As Integer
        Dim TBMembers As Integer
        Dim X1b As Integer
        Dim Y1b As Integer
        Dim PosSizeTB() As Integer
        Dim LeftLimit() As Integer
        Dim NameSizeTB() As Integer
        Dim PointSizeTB() As Integer
        Dim COMBTPI As Integer
        Dim TB_ComboBoxDDIDMax As Integer
        Dim TBGroupMax As Integer
        Dim xTPI As Integer
        Dim TBGroupMaxf1 As Integer
        Dim TB_ComboBoxDDIDMaxf1 As Integer
        Dim TBGroupMaxf2 As Integer
        Dim TB_ComboBoxDDIDMaxf2 As Integer
        Dim MaxTBPanelHeightSize As Integer
        Dim PosSizeMax As Integer

        ' Base sizes in pixels. The layout pass recomputes NameSize, PointSize and RightLimit;
        ' PosSize, ColumnGap, GroupTitleSize and RowGap keep these values.
        X1b = 50
        Y1b = 20
        ColumnGap = Y1b
        PosSize = 40
        NameSize = ColumnGap + PosSize + Y1b
        NameWidth = 120
        PointSize = NameSize + NameWidth + Y1b
        PointWidth = 30
        RightLimit = PointSize + PointWidth + Y1b
        GroupTitleSize = 100
        StatusSize = 80
        RowGap = 30
        ' Per-group layout widths, indexed from 1 by group; slot 0 is left unused.
        ReDim LeftLimit(TB_NumGroups(xPanel))
        ReDim NameSizeTB(TB_NumGroups(xPanel))
        ReDim PointSizeTB(TB_NumGroups(xPanel))
        ReDim PosSizeTB(TB_NumGroups(xPanel))

        Dim lbl_TBG_Statusf1() As Label
        Dim lbl_TBG_Titlef1() As Label
        Dim cbox_TB_Posf1(,) As ComboBox
        Dim lbl_TB_Namef1(,) As Label
        Dim lbl_TB_Pointsf1(,) As Label
        Dim btn_TieBreakOK2f1() As Button

        TBGroupMaxf1 = 0
        TB_ComboBoxDDIDMaxf1 = 0
        TBGroupMaxf2 = 0
        TB_ComboBoxDDIDMaxf2 = 0
        TBGroupMax = 0
        TB_ComboBoxDDIDMax = 0

        ' Finds the size of the largest panel-1 group, which sets the member dimension of the
        ' control arrays.
        TBGroupMaxf1 = TB_NumGroups(1)
        For TBGroup = 1 To TBGroupMaxf1
            If TB_ComboBoxDDIDMaxf1 < TB_NumTPIinGroups(1, TBGroup) Then
                TB_ComboBoxDDIDMaxf1 = TB_NumTPIinGroups(1, TBGroup)
            End If
        Next TBGroup

        ' Panel 1 sizes the shared control arrays for its own groups only; the first dimension
        ' keeps room for both panels.
        If xPanel = 1 Then
            ReDim lbl_TBG_Status(2, TBGroupMaxf1)
            ReDim lbl_TBG_Title(2, TBGroupMaxf1)
            ReDim cbox_TB_Pos(2, TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim lbl_TB_Name(2, TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim lbl_TB_Points(2, TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim btn_TieBreakOK2(2, TBGroupMaxf1)
        End If
        ' A plain ReDim would drop panel 1's controls, and ReDim Preserve can only grow the last
        ' dimension. Panel 1's control references are therefore copied into these temporary arrays
        ' first.
        If xPanel = 2 Then
            'Finals Session -1
            'and Finals Session
            ReDim lbl_TBG_Statusf1(TBGroupMaxf1)
            ReDim lbl_TBG_Titlef1(TBGroupMaxf1)
            ReDim cbox_TB_Posf1(TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim lbl_TB_Namef1(TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim lbl_TB_Pointsf1(TBGroupMaxf1, TB_ComboBoxDDIDMaxf1)
            ReDim btn_TieBreakOK2f1(TBGroupMaxf1)

            For TBGroup = 1 To TBGroupMaxf1
                lbl_TBG_Statusf1(TBGroup) = lbl_TBG_Status(1, TBGroup)
                lbl_TBG_Titlef1(TBGroup) = lbl_TBG_Title(1, TBGroup)
                For xTPI = 1 To TB_ComboBoxDDIDMaxf1
                    cbox_TB_Posf1(TBGroup, xTPI) = cbox_TB_Pos(1, TBGroup, xTPI)
                    lbl_TB_Namef1(TBGroup, xTPI) = lbl_TB_Name(1, TBGroup, xTPI)
                    lbl_TB_Pointsf1(TBGroup, xTPI) = lbl_TB_Points(1, TBGroup, xTPI)
                Next xTPI
                btn_TieBreakOK2f1(TBGroup) = btn_TieBreakOK2(1, TBGroup)
            Next TBGroup

            'Do Final 2
            TBGroupMaxf2 = TB_NumGroups(2)
            ' The arrays are resized to the larger group count and larger group size of the two
            ' panels. For example, panel 1 with 2 groups of up to 3 members and panel 2 with 1
            ' group of 5 gives (2, 2, 5).
            If TBGroupMaxf1 > TBGroupMaxf2 Then TBGroupMax = TBGroupMaxf1 Else TBGroupMax = TBGroupMaxf2

            For TBGroup = 1 To TBGroupMaxf2
                If TB_ComboBoxDDIDMaxf2 < TB_NumTPIinGroups(2, TBGroup) Then
                    TB_ComboBoxDDIDMaxf2 = TB_NumTPIinGroups(2, TBGroup)
                End If
            Next TBGroup
            If TB_ComboBoxDDIDMaxf1 > TB_ComboBoxDDIDMaxf2 Then TB_ComboBoxDDIDMax = TB_ComboBoxDDIDMaxf1 Else TB_ComboBoxDDIDMax = TB_ComboBoxDDIDMaxf2

            ReDim lbl_TBG_Status(2, TBGroupMax)
            ReDim lbl_TBG_Title(2, TBGroupMax)
            ReDim cbox_TB_Pos(2, TBGroupMax, TB_ComboBoxDDIDMax)
            ReDim lbl_TB_Name(2, TBGroupMax, TB_ComboBoxDDIDMax)
            ReDim lbl_TB_Points(2, TBGroupMax, TB_ComboBoxDDIDMax)
            ReDim btn_TieBreakOK2(2, TBGroupMax)

            ' Panel 1's controls are put back after the resize.
            For TBGroup = 1 To TBGroupMaxf1
                lbl_TBG_Status(1, TBGroup) = lbl_TBG_Statusf1(TBGroup)
                lbl_TBG_Title(1, TBGroup) = lbl_TBG_Titlef1(TBGroup)
                For xTPI = 1 To TB_ComboBoxDDIDMaxf1
                    cbox_TB_Pos(1, TBGroup, xTPI) = cbox_TB_Posf1(TBGroup, xTPI)
                    lbl_TB_Name(1, TBGroup, xTPI) = lbl_TB_Namef1(TBGroup, xTPI)
                    lbl_TB_Points(1, TBGroup, xTPI) = lbl_TB_Pointsf1(TBGroup, xTPI)
                Next xTPI
                btn_TieBreakOK2(1, TBGroup) = btn_TieBreakOK2f1(TBGroup)
            Next TBGroup
        End If

        ' Any earlier panel for this index is replaced. The new one starts hidden and is placed by
        ' RePositionTBPanel.
        If pnl_TB(xPanel) IsNot Nothing Then
            pnl_TB(xPanel).Dispose()
        End If
        pnl_TB(xPanel) = New System.Windows.Forms.Panel()
        pnl_TB(xPanel).AutoScroll = True
        AddHandler pnl_TB(xPanel).Click, AddressOf Handler_pnl_TB_Click
        AddHandler pnl_TB(xPanel).Scroll, AddressOf Handler_pnl_TB_Scroll
        AddHandler pnl_TB(xPanel).Paint, AddressOf Handler_pnl_TB_Paint
        pnl_FormData.Controls.Add(pnl_TB(xPanel))
        Call RePositionTBPanel(xPanel)
        pnl_TB(xPanel).Visible = False

        ' Header labels and the print button get a placeholder location here and are moved once
        ' the group columns have been laid out.
        lbl_TieBreak1(xPanel) = New Label()
        lbl_TieBreak1(xPanel).Text = "Tie Break / Run Off"
        lbl_TieBreak1(xPanel).Location = New System.Drawing.Point(10, 10) 'The location will be changed
        pnl_TB(xPanel).Controls.Add(lbl_TieBreak1(xPanel))
        NumAdds = NumAdds + 1

        lbl_TieBreak2(xPanel) = New Label()
        lbl_TieBreak2(xPanel).Text = "Tie Break / Run Off"
        lbl_TieBreak2(xPanel).Location = New System.Drawing.Point(10, 10) 'The location will be changed
        pnl_TB(xPanel).Controls.Add(lbl_TieBreak2(xPanel))
        NumAdds = NumAdds + 1

        lbl_TB_Status(xPanel) = New Label()
        lbl_TB_Status(xPanel).Location = New System.Drawing.Point(10, 10) 'The location will be changed
        pnl_TB(xPanel).Controls.Add(lbl_TB_Status(xPanel))
        NumAdds = NumAdds + 1

        btn_TieBreakPrint(xPanel) = New Button()
        btn_TieBreakPrint(xPanel).Location = New System.Drawing.Point(10, 10) 'The location will be changed
        btn_TieBreakPrint(xPanel).Text = "Print_TB"
        ' The print button's Name carries the panel number for its click handler; the button is
        ' shown only in auto-test mode.
        btn_TieBreakPrint(xPanel).Name = CStr(xPanel)
        AddHandler btn_TieBreakPrint(xPanel).Click, AddressOf Handler_btn_TieBreakPrint
        pnl_TB(xPanel).Controls.Add(btn_TieBreakPrint(xPanel))
        NumAdds = NumAdds + 1
        If tpAutoTest = False Then
            btn_TieBreakPrint(xPanel).Visible = False
        End If

        ' Chooses which session's total is shown in the points column: NumSessions for panel 1 and
        ' NumSessions + NumSemiFinals for panel 2.
        SessionPtr = 0
        If xPanel = 1 Then
            SessionPtr = Comp.NumSessions
        ElseIf xPanel = 2 Then
            SessionPtr = Comp.NumSessions + Comp.NumSemiFinals
        End If

        For TBGroup = 1 To TB_NumGroups(xPanel)
            lbl_TBG_Status(xPanel, TBGroup) = New Label()
            lbl_TBG_Status(xPanel, TBGroup).AutoSize = True
            ' The status text and colour come from whether the group has already been processed.
            lbl_TBG_Status(xPanel, TBGroup).Text = GetTBGStatus(TB_Processed(xPanel, TBGroup))
            lbl_TBG_Status(xPanel, TBGroup).ForeColor = GetTBGStatusForeColor(TB_Processed(xPanel, TBGroup))
            lbl_TBG_Status(xPanel, TBGroup).Font = New Drawing.Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
            pnl_TB(xPanel).Controls.Add(lbl_TBG_Status(xPanel, TBGroup))
            NumAdds = NumAdds + 1

            lbl_TBG_Title(xPanel, TBGroup) = New Label()
            lbl_TBG_Title(xPanel, TBGroup).AutoSize = True
            lbl_TBG_Title(xPanel, TBGroup).Text = TB_GroupDescription(xPanel, TBGroup)
            lbl_TBG_Title(xPanel, TBGroup).Font = New Drawing.Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
            pnl_TB(xPanel).Controls.Add(lbl_TBG_Title(xPanel, TBGroup))
            NumAdds = NumAdds + 1

            TBMember = 0
            For TBMembers = 1 To TB_NumTPIinGroups(xPanel, TBGroup)
                TBMember = TBMember + 1
                'Position ComboBox
                cbox_TB_Pos(xPanel, TBGroup, TBMembers) = New ComboBox()
                ' The name encodes panel, group and member, for example "2.1.3", which the
                ' SelectedIndexChanged handler splits on the dots.
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Name = CStr(xPanel) & "." & CStr(TBGroup) & "." & CStr(TBMembers)
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Width = PosSize
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).DropDownStyle = ComboBoxStyle.DropDownList
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Font = _
                    New Drawing.Font("Arial", Z3 - 4, FontStyle.Bold Or FontStyle.Italic)
                pnl_TB(xPanel).Controls.Add(cbox_TB_Pos(xPanel, TBGroup, TBMembers))
                NumAdds = NumAdds + 1
                ' Once a group is processed, its combos are locked.
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Enabled = Not TB_Processed(xPanel, TBGroup)

                LeftLimit(TBGroup) = PosSize
                AddHandler cbox_TB_Pos(xPanel, TBGroup, TBMembers).SelectedIndexChanged, AddressOf Handler_cbox_TieBreakPosition_SelectedIndexChanged
                AddHandler cbox_TB_Pos(xPanel, TBGroup, TBMembers).GotFocus, AddressOf Handler_cbox_TieBreakPosition_GotFocus
                AddHandler cbox_TB_Pos(xPanel, TBGroup, TBMembers).LostFocus, AddressOf Handler_cbox_TieBreakPosition_LostFocus
                ' The list holds a blank and then 1 to n, so a group of 3 offers "", "1", "2" and
                ' "3". MaxDropDownItems is set to n + 1 below so the whole list shows.
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Items.Add("")
                For COMBTPI = 1 To TB_NumTPIinGroups(xPanel, TBGroup)
                    cbox_TB_Pos(xPanel, TBGroup, TBMembers).Items.Add(COMBTPI.ToString())
                Next COMBTPI
                ' Setting Text restores the saved position. This can raise SelectedIndexChanged,
                ' which does nothing unless the focus flag is True.
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Text = TB_Pos(xPanel, TBGroup, TBMembers)
                ' In auto-test mode the combo accepts typed text with autocomplete, and the Leave
                ' handler checks what was typed.
                If tpAutoTest = True Then
                    AddHandler cbox_TB_Pos(xPanel, TBGroup, TBMembers).Leave, AddressOf Handler_cbox_TieBreakPosition_Leave
                    cbox_TB_Pos(xPanel, TBGroup, TBMembers).AutoCompleteSource = AutoCompleteSource.ListItems
                    cbox_TB_Pos(xPanel, TBGroup, TBMembers).DropDownStyle = ComboBoxStyle.DropDown
                    cbox_TB_Pos(xPanel, TBGroup, TBMembers).AutoCompleteMode = AutoCompleteMode.Append
                End If

                'Team or Individual Name
                lbl_TB_Name(xPanel, TBGroup, TBMembers) = New Label()
                lbl_TB_Name(xPanel, TBGroup, TBMembers).AutoSize = True
                lbl_TB_Name(xPanel, TBGroup, TBMembers).Text = Comp.UnitName(TB_UnitID(xPanel, TBGroup, TBMembers))
                lbl_TB_Name(xPanel, TBGroup, TBMembers).Font = New Drawing.Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
                pnl_TB(xPanel).Controls.Add(lbl_TB_Name(xPanel, TBGroup, TBMembers))
                NumAdds = NumAdds + 1
                ' Tracks the widest name label in each group; this decides where the points column
                ' starts.
                If NameSizeTB(TBGroup) < lbl_TB_Name(xPanel, TBGroup, TBMembers).Width Then
                    NameSizeTB(TBGroup) = lbl_TB_Name(xPanel, TBGroup, TBMembers).Width
                End If

                'Point
                lbl_TB_Points(xPanel, TBGroup, TBMembers) = New Label()
                lbl_TB_Points(xPanel, TBGroup, TBMembers).AutoSize = True
                lbl_TB_Points(xPanel, TBGroup, TBMembers).Text = Comp.OssGTorTotal(TB_UnitID(xPanel, TBGroup, TBMembers), SessionPtr)
                lbl_TB_Points(xPanel, TBGroup, TBMembers).Font = New Drawing.Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
                pnl_TB(xPanel).Controls.Add(lbl_TB_Points(xPanel, TBGroup, TBMembers))
                NumAdds = NumAdds + 1
                ' Tracks the widest points label in each group; this decides how far the next
                ' group's column is shifted right.
                If PointSizeTB(TBGroup) < lbl_TB_Points(xPanel, TBGroup, TBMembers).Width Then
                    PointSizeTB(TBGroup) = lbl_TB_Points(xPanel, TBGroup, TBMembers).Width
                End If
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).MaxDropDownItems = TB_NumTPIinGroups(xPanel, TBGroup) + 1
            Next TBMembers

            'Tie Break Ok Button2
            btn_TieBreakOK2(xPanel, TBGroup) = New Button()
            btn_TieBreakOK2(xPanel, TBGroup).Location = New System.Drawing.Point(10, 10) 'The location will be changed
            btn_TieBreakOK2(xPanel, TBGroup).AutoSize = True
            btn_TieBreakOK2(xPanel, TBGroup).Text = "Close this TB group"
            If tpAutoTest = True Then
                btn_TieBreakOK2(xPanel, TBGroup).Text = btn_TieBreakOK2(xPanel, TBGroup).Text & " " & CStr(TBGroup)
            End If
            ' The name "panel.group" tells the OK handler which group to close.
            btn_TieBreakOK2(xPanel, TBGroup).Name = CStr(xPanel) & "." & CStr(TBGroup)
            AddHandler btn_TieBreakOK2(xPanel, TBGroup).Click, AddressOf Handler_btn_TieBreakOK2
            pnl_TB(xPanel).Controls.Add(btn_TieBreakOK2(xPanel, TBGroup))
            NumAdds = NumAdds + 1
            btn_TieBreakOK2(xPanel, TBGroup).Enabled = Not TB_Processed(xPanel, TBGroup)
        Next TBGroup

        ' RightLimit becomes the running left offset of each group column. Rows sit at
        ' GroupTitleSize + member * RowGap: the status label is at y 65, the title at 90, member 1
        ' at 130 and member 3 at 190.
        RightLimit = 0
        For TBGroup = 1 To TB_NumGroups(xPanel)
            lbl_TBG_Status(xPanel, TBGroup).Location = New Drawing.Point(ColumnGap + RightLimit, GroupTitleSize - 35)
            lbl_TBG_Title(xPanel, TBGroup).Location = New Drawing.Point(ColumnGap + RightLimit, GroupTitleSize - 10)
            TBMember = 0
            MaxTBPanelHeightSize = 0
            ' Within a column the combo is at x 20, the name at 20 + 40 + 20 = 80, and the points
            ' at 80 + widest name + 20, each shifted by RightLimit.
            NameSize = ColumnGap + LeftLimit(TBGroup) + Y1b
            PointSize = NameSize + NameSizeTB(TBGroup) + Y1b
            For TBMembers = 1 To TB_NumTPIinGroups(xPanel, TBGroup)
                TBMember = TBMember + 1
                cbox_TB_Pos(xPanel, TBGroup, TBMembers).Location = _
                    New Drawing.Point(ColumnGap + RightLimit, GroupTitleSize + TBMember * RowGap)
                lbl_TB_Name(xPanel, TBGroup, TBMembers).Location = _
                    New Drawing.Point(NameSize + RightLimit, GroupTitleSize + TBMember * RowGap)
                lbl_TB_Points(xPanel, TBGroup, TBMembers).Location = _
                    New Drawing.Point(PointSize + RightLimit, GroupTitleSize + TBMember * RowGap)
                If PosSizeMax < GroupTitleSize + TBMember * RowGap Then
                    PosSizeMax = GroupTitleSize + TBMember * RowGap
                End If
                If MaxTBPanelHeightSize < GroupTitleSize + TBMember * RowGap Then
                    MaxTBPanelHeightSize = GroupTitleSize + TBMember * RowGap
                End If
            Next TBMembers
            ' The OK button sits 1.5 row gaps (45 px) below the group's last row; for 3 members
            ' that is y 235.
            btn_TieBreakOK2(xPanel, TBGroup).Location = New Drawing.Point(ColumnGap + RightLimit, MaxTBPanelHeightSize + CInt(1.5 * RowGap))
            ' The next group starts to the right of this group's widest points label plus a 20 px
            ' gap.
            RightLimit = RightLimit + PointSize + PointSizeTB(TBGroup) + Y1b
        Next TBGroup
        ' Places the print button 50 px below group 1's OK button, so at least one group must
        ' exist.
        btn_TieBreakPrint(xPanel).Location = New System.Drawing.Point(btn_TieBreakOK2(xPanel, 1).Location.X, btn_TieBreakOK2(xPanel, 1).Location.Y + 50)

        lbl_TieBreak1(xPanel).Location = New System.Drawing.Point(X1, Y1)
        lbl_TieBreak1(xPanel).AutoSize = True
        lbl_TieBreak1(xPanel).Font = New Drawing.Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)

        lbl_TieBreak2(xPanel).AutoSize = True
        lbl_TieBreak2(xPanel).Font = New Drawing.Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)
        ' The right header is placed by the left header's width, and the status label halfway
        ' across the same span.
        lbl_TieBreak2(xPanel).Location = New Point(pnl_TB(xPanel).Width - lbl_TieBreak1(xPanel).Width - X1, Y1)

        lbl_TB_Status(xPanel).AutoSize = True
        lbl_TB_Status(xPanel).Font = New Drawing.Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)
        lbl_TB_Status(xPanel).Location = New Drawing.Point(CInt((pnl_TB(xPanel).Width - lbl_TieBreak1(xPanel).Width - X1) / 2.0), Y1)

        If tpAutoTest = True Then
            ' In auto-test mode the panel is printed as soon as it is built.
            Call PrintTieBreakPanel(xPanel, False)
        End If

    End Sub

    ''' <summary>
    ''' Searches member slots 1 to the upper bound of the third dimension for TpiName in the given
    ''' group. If more than one slot matches, the last one wins. When nothing matches, the user is
    ''' warned and 0 is returned.
    ''' </summary>
    Private Function FindOrgNameNum(ByVal xPanel As Integer, ByVal TBgroup As Integer, ByVal TpiName As String, ByVal OrgUnsortedNames(,,) As String) As Integer
        'Return the original number of the tpi (based on OrgUnsortedNames), given by the correct name TpiName
        'and the group, in which this tpi is contained
        Dim xTPI As Integer
        Dim TpiFound As Boolean
        Dim J As Integer

        xTPI = 0
        TpiFound = False

        For J = 1 To OrgUnsortedNames.GetUpperBound(2)
            If TpiName = OrgUnsortedNames(xPanel, TBgroup, J) Then
                xTPI = J
                TpiFound = True
            End If
        Next J
        If TpiFound = False Then
            Call MsgBox("Internal Error 02 in CountBack validation loops!")
        End If
        Return xTPI
    End Function

    ''' <summary>
    ''' Accepts text that exactly matches a list item or is empty. Anything else shows a critical
    ''' message and End stops the whole application at once.
    ''' </summary>
    Private Sub Handler_cbox_TieBreakPosition_Leave(ByVal Sender As Object, ByVal e As EventArgs)
        'Only used by the AutoTest
        If tpAutoTest = False Then Exit Sub
        Dim EnteredText As String
        EnteredText = CType(Sender, ComboBox).Text
        For Each DDItem As String In DirectCast(Sender, System.Windows.Forms.ComboBox).Items
            If EnteredText = DDItem Then Exit Sub
        Next DDItem
        If EnteredText = "" Then Exit Sub
        'Invalid Input
        Dim ccName As String
        Dim MBoxCaption As String
        Dim MBoxText1 As String
        Dim MBoxText2 As String
        ccName = CType(Sender, System.Windows.Forms.ComboBox).Name
        MBoxCaption = "ComboBox Input Error!"
        MBoxText1 = "Illigal value " & EnteredText & " entered for ComboBox " & ccName & "." & vbCrLf & vbCrLf
        MBoxText2 = "GamesPro will exit!"
        Call MsgBox(MBoxText1 & MBoxText2, MsgBoxStyle.Critical, MBoxCaption)
        End
    End Sub

    ''' <summary>
    ''' Runs only while the focus flag is set, so a Text change made in code while no combo has
    ''' focus does nothing.
    ''' </summary>
    Private Sub Handler_cbox_TieBreakPosition_SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If Not cbox_TieBreakPosition_ExecuteCode Then Exit Sub
        Dim ccName As String
        Dim TBPanel_xTBG_xTPI() As String
        Dim xPanel As Integer
        Dim xTBG As Integer
        Dim xTPI As Integer
        Dim NewIntPosition As Integer
        Dim TPI As Integer

        ' The combo name "panel.group.member" gives the three indices into the control and TB
        ' arrays.
        ccName = CType(Sender, System.Windows.Forms.ComboBox).Name
        TBPanel_xTBG_xTPI = ccName.Split("."c)
        xPanel = CInt(TBPanel_xTBG_xTPI(0))
        xTBG = CInt(TBPanel_xTBG_xTPI(1))
        xTPI = CInt(TBPanel_xTBG_xTPI(2))

        ' Val turns a blank combo into 0, which never equals a real position of 1 or more. Picking
        ' 2 when another member already shows "2" blanks this combo and warns the user.
        If cbox_TB_Pos(xPanel, xTBG, xTPI).Text <> "" Then
            NewIntPosition = CInt(cbox_TB_Pos(xPanel, xTBG, xTPI).Text)
            For TPI = 1 To TB_NumTPIinGroups(xPanel, xTBG)
                If Not TPI = xTPI And NewIntPosition = CInt(Val(cbox_TB_Pos(xPanel, xTBG, TPI).Text)) Then
                    cbox_TB_Pos(xPanel, xTBG, xTPI).Text = ""
                    Call MsgBox("The position " & NewIntPosition & " is already in use!")
                End If
            Next TPI
        End If

        ' The stored text may be "" when a duplicate was rejected; it is then handed to
        ' RegistrateTBUserInput and saved.
        TB_Pos(xPanel, xTBG, xTPI) = cbox_TB_Pos(xPanel, xTBG, xTPI).Text

        'Here we process the forms input
        Call RegistrateTBUserInput(xPanel)

        Call WriteTB1TB2ToClass()
        Call WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub Handler_cbox_TieBreakPosition_GotFocus(ByVal Sender As Object, ByVal e As EventArgs)
        cbox_TieBreakPosition_ExecuteCode = True
    End Sub

    Private Sub Handler_cbox_TieBreakPosition_LostFocus(ByVal Sender As Object, ByVal e As EventArgs)
        cbox_TieBreakPosition_ExecuteCode = False
    End Sub

    ''' <summary>
    ''' Shows a message box first. The button's Name holds the panel number, which is passed to
    ''' ProcessTieBreakOK.
    ''' </summary>
    Private Sub Handler_btn_TieBreakOK(ByVal Sender As Object, ByVal e As EventArgs)
        Dim xPanel As Integer

        Call MsgBox("Do Not Use!")

        xPanel = CInt(DirectCast(Sender, System.Windows.Forms.Button).Name)
        Call ProcessTieBreakOK(xPanel)
    End Sub
End Class
