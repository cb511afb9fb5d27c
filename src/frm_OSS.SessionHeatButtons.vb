' Lays out, labels and wires up the row of session, semi-final, final and tie-break buttons on the
' data panel, with a row of heat buttons under each, and handles their clicks.
' RePositionSessionButtonPanel sizes every button from the panel width and the counts held in
' Comp, hides every button first and then shows only the ones in use, so it must run after the
' buttons exist and whenever those counts change. Click handlers read the session and heat numbers
' back from each button's Name and pass them to LoadHeat or LoadTieBreak. The remaining handlers
' delete all results and reset statuses, or edit hat colours per line, keeping Comp and the two
' parallel sets of text boxes in step.
Option Explicit On

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Text box arrays indexed by line number: the HCN arrays show a line's hat colour name and the
    ''' HCo arrays show the colour itself as BackColor; the 1 and 2 sets are always written together
    ''' with the same values.
    ''' </summary>
    Private tbox_TeamHCN1() As System.Windows.Forms.TextBox
    Private tbox_TeamHCo1() As System.Windows.Forms.TextBox
    Private tbox_TeamHCN2() As System.Windows.Forms.TextBox
    Private tbox_TeamHCo2() As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Nothing is laid out until the session button array has been created.
    ''' </summary>
    Private Sub RePositionSessionButtonPanel()
        If btn_Session Is Nothing Then
            Exit Sub
        End If

        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim jj As Integer
        Dim ButtLeft As Integer
        Dim HeatLeft As Integer
        Dim ButtWidth As Integer
        Dim BetwnSpace As Single
        Dim BttmMarg As Integer
        Dim FormWidth As Integer
        Dim UsedTBs As Integer
        Dim NumBtns As Integer
        Dim NumTBs As Integer
        Dim NumHeats As Integer
        Dim HeatButtGap As Integer
        Dim LF As Integer

        Dim BttnTop As Integer
        Dim HeatButtTop As Integer
        Dim HeatBttnTop As Integer

        Dim fButtHtWd_X As Single
        Dim BttnHBtnPixWidth As Integer
        Dim fButtVtWd_X As Single
        Dim fTBButtWd_X As Single
        Dim BttnVtPixWidth As Integer
        Dim TBPixWidth As Integer
        Dim fBttnHBtnPixWidth As Single
        Dim fBttnVtPixWidth As Single
        Dim fTBPixWidth As Single

        ' Counts how many tie-break buttons (0 to 2) will sit in the row; they are half the width
        ' of a session button.
        UsedTBs = 0
        If TB_Exists(1) Then
            UsedTBs = 1
        End If
        If TB_Exists(2) Then
            UsedTBs += 1
        End If

        BttnTop = 1
        HeatButtTop = 2
        BttmMarg = 3
        NumBtns = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
        NumTBs = UsedTBs
        ButtWidth = 10
        ' Width ratios relative to a session button: gap between heat buttons 1/10, tie-break
        ' button 1/2, gap between top-row buttons 5/100.
        fButtHtWd_X = 1 / 10
        fButtVtWd_X = 1 / 2
        fTBButtWd_X = 5 / 100

        pnl_FormDataButtons.Location = New System.Drawing.Point(spPanelDataMargin, spPanelDataMargin)
        pnl_FormDataButtons.Width = pnl_FormData.Width - (2 * spPanelDataMargin)
        pnl_FormDataButtons.BorderStyle = BorderStyle.FixedSingle

        FormWidth = pnl_FormDataButtons.Width

        ' Solves the panel width for one session button's width W, with ButtWidth reserved as
        ' margin: FormWidth - ButtWidth = W * (buttons + 0.5 * tie-breaks + 0.05 * (buttons +
        ' tie-breaks - 1) gaps). Example: width 1010, 4 buttons, no tie-breaks gives 1000 / 4.15 =
        ' 240.96, rounded to 241, with gaps of 12.
        fBttnHBtnPixWidth = (FormWidth - ButtWidth) / (NumBtns + NumTBs * fButtVtWd_X + NumBtns * fTBButtWd_X + NumTBs * fTBButtWd_X - fTBButtWd_X)
        BttnHBtnPixWidth = CInt(fBttnHBtnPixWidth)
        fBttnVtPixWidth = BttnHBtnPixWidth * fButtVtWd_X
        BttnVtPixWidth = CInt(fBttnVtPixWidth)
        fTBPixWidth = BttnHBtnPixWidth * fTBButtWd_X
        TBPixWidth = CInt(fTBPixWidth)

        ' Compares the exact row width with the width after rounding each piece to whole pixels.
        ' With the example, 1020.006 - 1020 leaves 0.006, so the left margin becomes CInt(10.006 /
        ' 2) = 5 and the row sits close to centred.
        BetwnSpace = ButtWidth + NumBtns * fBttnHBtnPixWidth + NumTBs * fBttnVtPixWidth + (NumBtns + NumTBs - 1) * fTBPixWidth + ButtWidth -
                     (ButtWidth + NumBtns * BttnHBtnPixWidth + NumTBs * BttnVtPixWidth + (NumBtns + NumTBs - 1) * TBPixWidth + ButtWidth)
        If BetwnSpace > 0 Then
            ButtWidth = CInt((ButtWidth + BetwnSpace) / 2)
        Else
            ' With a negative difference, for example -0.6, the margin becomes 10 + CInt(-0.6) - 5
            ' = 4.
            ButtWidth = ButtWidth + CInt(BetwnSpace) - CInt(ButtWidth / 2)
        End If

        ' Skjul alle Session og Heat button.....
        For i = 1 To TotNumSessions
            btn_Session(i).Visible = False
            For j = 1 To MaxUsedHeats
                btn_Heat(i, j).Visible = False
            Next j
        Next i
        btn_TBsBeforeSemiFinals.Visible = False
        btn_TBsBeforeFinals.Visible = False


        ' Sett Hedersesbuttonene ....
        ButtLeft = ButtWidth

        ' SESSION 1 - FORMIDDAG
        ' =====================
        For i = 1 To Comp.NumSessions
            btn_Session(i).Text = Comp.SessionDesc(i, False, False)
            btn_Session(i).Location = New System.Drawing.Point(ButtLeft, BttnTop)
            btn_Session(i).Width = BttnHBtnPixWidth
            btn_Session(i).Visible = True
            ButtLeft = ButtLeft + BttnHBtnPixWidth + TBPixWidth
        Next i
        ' ETTERMIDDAG TIE BRAKE (1, inaktivt, men pleiv skjult)
        ' ======================================================
        If TB_Exists(1) Then
            If tpAutoTest Then
                btn_TBsBeforeSemiFinals.Text = "TB 1"
            Else
                btn_TBsBeforeSemiFinals.Text = "Tie Break"
            End If
            btn_TBsBeforeSemiFinals.Location = New System.Drawing.Point(ButtLeft, BttnTop)
            btn_TBsBeforeSemiFinals.Width = BttnVtPixWidth
            btn_TBsBeforeSemiFinals.Visible = True
            ButtLeft = ButtLeft + BttnVtPixWidth + TBPixWidth
        End If

        ' Sett Hedersesbuttonene for Semi's....
        For i = Comp.NumSessions + 1 To (Comp.NumSessions + Comp.NumSemiFinals)
            btn_Session(i).Text = Comp.SessionDesc(i, False, False)
            btn_Session(i).Location = New System.Drawing.Point(ButtLeft, BttnTop)
            btn_Session(i).Width = BttnHBtnPixWidth
            btn_Session(i).Visible = True
            ButtLeft = ButtLeft + BttnHBtnPixWidth + TBPixWidth
        Next i

        ' SESSION 2 - ETTERMIDDAGSFINALER TIL LUNSJ
        ' ==========================================

        ' ETTERMIDDAG TIE BRAKE (2, inaktivt, men pleiv skjult)
        ' ======================================================
        If TB_Exists(2) Then
            If tpAutoTest Then
                btn_TBsBeforeFinals.Text = "TB 2"
            Else
                btn_TBsBeforeFinals.Text = "Tie Break"
            End If
            btn_TBsBeforeFinals.Location = New System.Drawing.Point(ButtLeft, BttnTop)
            btn_TBsBeforeFinals.Width = BttnVtPixWidth
            btn_TBsBeforeFinals.Visible = True
            ButtLeft = ButtLeft + BttnVtPixWidth + TBPixWidth
        End If

        ' Sett Hedersesbuttonene for Final's....
        For i = (Comp.NumSessions + Comp.NumSemiFinals + 1) To (Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals)
            btn_Session(i).Text = Comp.SessionDesc(i, False, False)
            btn_Session(i).Location = New System.Drawing.Point(ButtLeft, BttnTop)
            btn_Session(i).Width = BttnHBtnPixWidth
            btn_Session(i).Visible = True
            ButtLeft = ButtLeft + BttnHBtnPixWidth + TBPixWidth
        Next i

        ' Session/semi/final first row of heat buttons....
        HeatBttnTop = BttnTop + btn_Session(1).Size.Height + HeatButtTop

        ' Sett buttonet for hvert av Heatenne....
        For i = 1 To NumBtns
            ' Heat buttons share their session button's width: jj = W / (heats + 0.1 * (heats -
            ' 1)). For W = 241 and 4 heats, 241 / 4.3 rounds to 56, with a gap of 6.
            NumHeats = Comp.OssNumHeats(i)

            jj = CInt(BttnHBtnPixWidth / (NumHeats + NumHeats * fButtHtWd_X - fButtHtWd_X))
            ' The gap between heat buttons. In the example 54 / 10 rounds to 5.
            HeatButtGap = CInt(jj * fButtHtWd_X)
            If Comp.isSession(i) Then
                For j = 1 To NumHeats
                    ButtLeft = btn_Session(i).Location.X
                    ' Places heat j at (j - 1) * (jj + gap) from the session button's left edge;
                    ' in the example the offsets are 0, 62, 124 and 186.
                    HeatLeft = ButtLeft + ((jj + HeatButtGap) * j) - (jj + HeatButtGap)
                    If Not tpAutoTest Then
                        btn_Heat(i, j).Text = Comp.HeatDesc(i, j, Comp.OssNumHeats(i), True, False, False, False)
                    Else
                        btn_Heat(i, j).Text = "H" & CStr(i) & CStr(j)
                    End If
                    btn_Heat(i, j).Location = New System.Drawing.Point(HeatLeft, HeatBttnTop)
                    btn_Heat(i, j).Width = jj
                    btn_Heat(i, j).Visible = True
                Next j
            ElseIf Comp.isSemiFinal(i) Then
                For j = 1 To NumHeats
                    ButtLeft = btn_Session(i).Location.X
                    HeatLeft = ButtLeft + ((jj + HeatButtGap) * j) - (jj + HeatButtGap)
                    If Not tpAutoTest Then
                        btn_Heat(i, j).Text = Comp.HeatDesc(i, j, Comp.OssNumHeats(i), True, False, False, False)
                    Else
                        btn_Heat(i, j).Text = "H" & CStr(i) & CStr(j)
                    End If
                    btn_Heat(i, j).Location = New System.Drawing.Point(HeatLeft, HeatBttnTop)
                    btn_Heat(i, j).Width = jj
                    btn_Heat(i, j).Visible = True
                Next j
            ElseIf Comp.isFinal(i) Then

                LF = Comp.LowerFinals

                ' Run the Heats from Highest Heat Number to lowest
                ii = 0
                ' Finals are drawn from the highest heat number down, so heat NumHeats is
                ' leftmost; ii counts the positions from 1 while j counts the heats down.
                For j = NumHeats To 1 Step -1
                    ii = ii + 1
                    ButtLeft = btn_Session(i).Location.X
                    HeatLeft = ButtLeft + ((jj + HeatButtGap) * ii) - (jj + HeatButtGap)

                    If Not tpAutoTest Then
                        btn_Heat(i, j).Text = Comp.HeatDesc(i, j, Comp.OssNumHeats(i), True, False, False, False)
                    Else
                        btn_Heat(i, j).Text = "H" & CStr(i) & CStr(j)
                    End If
                    btn_Heat(i, j).Location = New System.Drawing.Point(HeatLeft, HeatBttnTop)
                    btn_Heat(i, j).Width = jj
                    btn_Heat(i, j).Visible = True
                Next j
            End If
        Next i
        ' Tie-break buttons have no heat row, so they are stretched to span both the session row
        ' and the heat row.
        btn_TBsBeforeSemiFinals.Height = btn_Session(1).Size.Height + HeatButtTop + btn_Heat(1, 1).Size.Height
        btn_TBsBeforeFinals.Height = btn_Session(1).Size.Height + HeatButtTop + btn_Heat(1, 1).Size.Height

        ' Panel height is the top offset, the two button rows with the gap between them, and the
        ' bottom margin.
        pnl_FormDataButtons.Height = BttnTop + btn_Session(1).Size.Height + HeatButtTop + btn_Heat(1, 1).Size.Height + BttmMarg

    End Sub

    Private Sub ResetOssButtonColors()
    End Sub

    ''' <summary>
    ''' Enables only the buttons in use, from index 1 through the last final.
    ''' </summary>
    Private Sub SetSessionButtonsEnabled()
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            btn_Session(i).Enabled = True
        Next i
    End Sub

    Private Sub SetSessionButtonsDisabled()
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            btn_Session(i).Enabled = False
        Next i
    End Sub

    ''' <summary>
    ''' The heat button loops also make each heat visible, so enabling or disabling heats undoes
    ''' SetHeatButtonsInvisible.
    ''' </summary>
    Private Sub SetHeatButtonsEnabled()
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For j = 1 To Comp.OssNumHeats(i)
                btn_Heat(i, j).Visible = True
                btn_Heat(i, j).Enabled = True
            Next j
        Next i
    End Sub

    Private Sub SetHeatButtonsDisabled()
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For j = 1 To Comp.OssNumHeats(i)
                btn_Heat(i, j).Visible = True
                btn_Heat(i, j).Enabled = False
            Next j
        Next i
    End Sub

    Private Sub SetHeatButtonsInvisible()
        For i = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For j = 1 To Comp.OssNumHeats(i)
                btn_Heat(i, j).Visible = False
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Builds a throwaway AutoSize heat button in slot (0, 0) and shows its measured width for the
    ''' texts "1", "H 1" and "Heat 1" next to the allowed ButtonWidth, then removes it from the
    ''' panel.
    ''' </summary>
    Private Sub ButtonArrayDescLevel(ByVal ButtonWidth As Integer, ByVal Description As String)
        Const DescLevel As Integer = 0
        btn_Heat(DescLevel, DescLevel) = New System.Windows.Forms.Button
        btn_Heat(DescLevel, DescLevel).Visible = False
        btn_Heat(DescLevel, DescLevel).Location = New System.Drawing.Point(1, 1)
        btn_Heat(DescLevel, DescLevel).Width = 1
        btn_Heat(DescLevel, DescLevel).AutoSize = True
        btn_Heat(DescLevel, DescLevel).Text = "1"
        pnl_FormDataButtons.Controls.Add(btn_Heat(DescLevel, DescLevel))
        MsgBox("1 Heat Butten lengde = " & CStr(btn_Heat(DescLevel, DescLevel).Width) & vbCrLf & "Tillat brukt lengde = " & CStr(ButtonWidth))
        btn_Heat(DescLevel, DescLevel).Text = "H 1"
        pnl_FormDataButtons.Controls.Add(btn_Heat(DescLevel, DescLevel))
        MsgBox("2 Heat Butten lengde = " & CStr(btn_Heat(DescLevel, DescLevel).Width) & vbCrLf & "Tillat brukt lengde = " & CStr(ButtonWidth))
        btn_Heat(DescLevel, DescLevel).Text = "Heat 1"
        pnl_FormDataButtons.Controls.Add(btn_Heat(DescLevel, DescLevel))
        MsgBox("3 Heat Butten lengde = " & CStr(btn_Heat(DescLevel, DescLevel).Width) & vbCrLf & "Tillat brukt lengde = " & CStr(ButtonWidth))
        pnl_FormDataButtons.Controls.Remove(btn_Heat(DescLevel, DescLevel))

    End Sub


    ''' <summary>
    ''' The session button's Name holds its session number, and a session click always opens heat 1
    ''' of that session.
    ''' </summary>
    Private Sub Handler_btn_Session_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim ErrMsg1, ErrMsg2, ErrMsg3 As String

        ErrMsg1 = "Heat is open for Edit....."
        ErrMsg2 = "A Heat is currently open for editing." & vbCrLf & vbCrLf
        ErrMsg3 = "That Heat must be ReClosed before you can view or add points to another Heat ."

        Call LoadHeat(CInt(CType(Sender, System.Windows.Forms.Button).Name), 1)
    End Sub


    Private Sub Handler_btn_Heat_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim Parts() As String
        Dim S As Integer
        Dim H As Integer

        ' Heat buttons are named "session.heat", so a Name of "3.2" loads session 3, heat 2; a
        ' Name without a dot fails at Parts(1).
        Parts = CType(Sender, System.Windows.Forms.Button).Name.Split("."c)
        S = CInt(Parts(0))
        H = CInt(Parts(1))
        Call LoadHeat(S, H)
    End Sub

    Private Sub Handler_btn_Heat_RightClick(ByVal Sender As Object,
                                            ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Right-clicking a heat only shows a message, and only in auto test mode.
        If tpAutoTest Then
            MsgBox("Do not use.")
        End If

    End Sub

    ''' <summary>
    ''' Tie-break 1 comes before the semi-finals and tie-break 2 before the finals, matching the
    ''' button positions in the layout.
    ''' </summary>
    Private Sub Handler_btn_TBSession_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        LoadTieBreak(1)
    End Sub

    Private Sub Handler_btn_TBSemiFinal_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        LoadTieBreak(2)

    End Sub

    Private Sub Handler_btn_Session_KeyDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The Right arrow always jumps to session button 2, whichever session button has focus.
        If e.KeyCode = Windows.Forms.Keys.Right Then
            btn_Session(2).PerformClick()
        End If
    End Sub

    Private Sub btn_WriterHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_WriterHelp.Click
        Dim MsgText1, MsgText2 As String
        MsgText1 = "Specific info for the writers is not implemented yet." & vbCrLf & vbCrLf
        MsgText2 = "Please use 'Help - View Documentation'" & " or " & "'Help - View Presentation'."

        MsgBox(MsgText1 & MsgText2, MsgBoxStyle.Information, "Writers help not awailable...")

    End Sub


    Private Sub btn_DeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_DeleteAll.Click
        Dim SS As Integer
        Dim HS As Integer
        Dim l As Integer
        Dim Race As Integer

        Dim MsgText1, MsgText2, MsgText3 As String

        MsgText1 = "Write 'YES' and press OK to DELETE ALL Race results entered for ALL Sessions and Heats" & vbCrLf & vbCrLf
        MsgText2 = "Please also note that you may have to reprint documents that you may have created from this screen." & vbCrLf & vbCrLf
        MsgText3 = "Do NOT press OK unless it has been approved by the competition host or the referee." & vbCrLf

        ' The answer is lower-cased, so YES, Yes or yes all confirm; the default "No!" and a
        ' cancelled box, which gives an empty string, do nothing.
        If InputBox(MsgText1 & MsgText3,
                    "Do you want to delete ?", "No!").ToLower = "yes" Then
            ' The UI is reset and locked before any data is cleared, so no session or heat can be
            ' opened while results are being deleted.
            Comp.OssHS(1, 1) = HeatStatus.NotOpenedYet
            ReSetCtrlButtons()
            SetSessionButtonsDisabled()
            SetHeatButtonsInvisible()
            MakeOSSInvisible()
            DeleteAllRaceResults()
            ' Draws are cleared from session 2 onward: in Seeding mode every heat loses its draw,
            ' otherwise only semi-finals and finals do and the later sessions keep theirs. Session
            ' 1's draw is never touched here.
            For SS = 2 To Comp.LastFinal()
                For HS = 1 To Comp.OssNumHeats(SS)
                    For l = 1 To Comp.OssNumLines(SS, HS)
                        If Comp.DrawMode = "Seeding" Then
                            Comp.OssDraw(SS, HS, l) = ""
                        ElseIf SS > Comp.NumSessions Then
                            Comp.OssDraw(SS, HS, l) = ""
                        End If
                    Next l
                Next HS
            Next SS
            ' Tie-breaks are removed, so the next layout has no tie-break buttons.
            TB_Exists(1) = False
            TB_Exists(2) = False
            ' Every race goes back to not opened, and then only race 1 of session 1, heat 1 is
            ' opened, making it the single starting point.
            For SS = 1 To Comp.LastFinal()
                For HS = 1 To Comp.OssNumHeats(SS)
                    For Race = 1 To Comp.OsxNumRaces(SS, HS)
                        Comp.OssRS(SS, HS, Race) = RaceStatus.NotOpenedYet
                    Next Race
                Next HS
            Next SS
            Comp.OssRS(1, 1, 1) = RaceStatus.Open
            InitialMsg()
            pnl_FormDataInfo.Refresh()
            ' The cleared state is stored and then written to the competition file, so the
            ' deletion persists.
            Call RegistrateUserInput()
            Call WriteTB1TB2ToClass()
            Call WriteCompFile(sp_CompFileName)
        End If

    End Sub

    Private Sub btn_ConfHatColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ConfHatColor.Click
        Dim ConfCon As frm_ConfHatCols
        Dim LineNum As Integer
        Dim Ans As DialogResult


        ' The dialog is given MaxUsedLines. Its result is stored before Dispose and used only
        ' after it. On OK the text boxes are refreshed from Comp's hat colour values, and nothing
        ' is read back from the dialog itself.
        ConfCon = New frm_ConfHatCols("ThisComp", MaxUsedLines)
        Ans = ConfCon.ShowDialog()
        ConfCon.Dispose()
        If Ans = Windows.Forms.DialogResult.OK Then
            For LineNum = 1 To MaxUsedLines
                tbox_TeamHCN1(LineNum).Text = Comp.OSSTPIHatColName(LineNum)
                tbox_TeamHCN2(LineNum).Text = Comp.OSSTPIHatColName(LineNum)
                tbox_TeamHCo1(LineNum).BackColor = Comp.OSSTPIHatColor(LineNum)
                tbox_TeamHCo2(LineNum).BackColor = Comp.OSSTPIHatColor(LineNum)
            Next LineNum
            Call RegistrateUserInput()
        End If

    End Sub

    Private Sub Handler_OSSHatColor_Click(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim TPINum As Integer
        Dim PreDefForm As frm_PreDefCols
        Dim Ans As DialogResult
        Dim ColNames(0), ColShort(0) As String
        Dim Cols(0) As System.Drawing.Color

        ' The clicked text box's Name holds the line number that gets the new colour.
        TPINum = CInt(CType(Sender, System.Windows.Forms.TextBox).Name)

        ' The one-element arrays go to the dialog, and element 0 of each is read back after OK as
        ' the chosen name, short code and colour.
        PreDefForm = New frm_PreDefCols("Choose", ColNames, ColShort, Cols)
        Ans = PreDefForm.ShowDialog()
        PreDefForm.Dispose()
        If Ans = Windows.Forms.DialogResult.OK Then
            ' Updates both text box sets and Comp together, then saves at once, unlike the
            ' configuration dialog above, which only registers the input.
            tbox_TeamHCN1(TPINum).Text = ColNames(0)
            tbox_TeamHCN2(TPINum).Text = ColNames(0)
            Comp.OSSTPIHatColName(TPINum) = ColNames(0)
            Comp.OSSTPIHatColShortCode(TPINum) = ColShort(0)
            tbox_TeamHCo1(TPINum).BackColor = Cols(0)
            tbox_TeamHCo2(TPINum).BackColor = Cols(0)
            Comp.OSSTPIHatColor(TPINum) = Cols(0)
            Call RegistrateUserInput()

            Call WriteCompFile(sp_CompFileName)

        End If

    End Sub

    Private Sub Handler_HatColorCursor(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim LineNum As Integer

        ' All four boxes of the line share the same Name, so any of them gives the line number;
        ' each then gets the arrow cursor.
        LineNum = CInt(DirectCast(sender, System.Windows.Forms.TextBox).Name)

        tbox_TeamHCN1(LineNum).Cursor = Windows.Forms.Cursors.Arrow
        tbox_TeamHCo1(LineNum).Cursor = Windows.Forms.Cursors.Arrow
        tbox_TeamHCN2(LineNum).Cursor = Windows.Forms.Cursors.Arrow
        tbox_TeamHCo2(LineNum).Cursor = Windows.Forms.Cursors.Arrow

    End Sub


End Class
