''' <summary>
''' Configures the semi-final and final heats. AccessibleName brings "True" on the first load of the
''' score sheets. After OK, without semi-final: AccessibleName = number of finals and
''' AccessibleDescription = lines per final ("8,8,6"); with one semi-final round: AccessibleName =
''' "LowerFinals,SemiFinals,Finals" and AccessibleDescription = the semi-final lines, then the final lines.
''' </summary>
Public Class frm_ConfFin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The heat count is capped at 26 because finals are labelled with the letters ChrW(64 + h), so
    ''' heat 1 is "A" and heat 26 is "Z".
    ''' </summary>
    Private Const MaxHeats As Integer = 26
    Private Const MaxLines As Integer = 20
    Private ReadOnly lbl_Intro As Label
    Private ReadOnly chbox_LowerFinals As CheckBox
    Private ReadOnly nud_NumSF As NumericUpDown
    Private ReadOnly nud_NumF As NumericUpDown
    Private ReadOnly flp_LinesSF As FlowLayoutPanel
    Private ReadOnly flp_LinesF As FlowLayoutPanel

    Public Sub New()
        Dim y As Integer = 50
        ' Lines per heat come from heat 1 of the last session, with a minimum of 1, so the
        ' divisions by lines below never divide by zero.
        Dim lines As Integer = Math.Max(Comp.OssNumLines(Comp.NumSessions, 1), 1)
        Dim tpis As Integer = Math.Max(Comp.OssNumTPI(Comp.NumSessions), lines)
        InitDialog(Me, "Configure (Semi-)Finals")
        lbl_Intro = Place(Me, New Label With {.Size = New Size(440, 34)}, 12, 12)
        If Comp.NumSemiFinals = 1 Then
            chbox_LowerFinals = Place(Me, New CheckBox, 12, y, "Lower finals (the B final and below are filled from the sessions)")
            chbox_LowerFinals.Checked = Comp.LowerFinals
            Place(Me, New Label, 12, y + 32, "Number of semi-final heats:")
            nud_NumSF = PlaceNum(Me, If(Comp.OssNumHeats(Comp.FirstSemiFinal) > 0, Comp.OssNumHeats(Comp.FirstSemiFinal), _
                                        CInt(Math.Ceiling(tpis / lines))), 1, MaxHeats, 250, y + 30)
            flp_LinesSF = Place(Me, New FlowLayoutPanel With {.Size = New Size(440, 64), .AutoScroll = True, _
                                                              .BorderStyle = BorderStyle.FixedSingle}, 12, y + 58)
            FillLinesPanel(flp_LinesSF, nud_NumSF, Comp.FirstSemiFinal, False, lines, tpis)
            ' Later changes pass s = 0 and tpis = 0, so newly added heats start at lines, while
            ' existing boxes keep their values.
            AddHandler nud_NumSF.ValueChanged, Sub() FillLinesPanel(flp_LinesSF, nud_NumSF, 0, False, lines, 0)
            y += 135
            ' With semi-finals in between, tpis is cleared so that the finals do not split the
            ' session's count again.
            tpis = 0
        End If
        Place(Me, New Label, 12, y + 2, "Number of finals:")
        nud_NumF = PlaceNum(Me, If(Comp.OssNumHeats(Comp.FirstFinal) > 0, Comp.OssNumHeats(Comp.FirstFinal), _
                                   If(tpis > 0, CInt(Math.Ceiling(tpis / lines)), 1)), 1, MaxHeats, 250, y)
        flp_LinesF = Place(Me, New FlowLayoutPanel With {.Size = New Size(440, 64), .AutoScroll = True, _
                                                         .BorderStyle = BorderStyle.FixedSingle}, 12, y + 28)
        FillLinesPanel(flp_LinesF, nud_NumF, Comp.FirstFinal, True, lines, tpis)
        AddHandler nud_NumF.ValueChanged, Sub() FillLinesPanel(flp_LinesF, nud_NumF, 0, True, lines, 0)
        Dim btn_OK = AddOkCancel(Me)
        ' With DialogResult None, the dialog stays open when btn_OK_Click rejects the input; the
        ' handler sets OK itself.
        btn_OK.DialogResult = DialogResult.None
        AddHandler btn_OK.Click, AddressOf btn_OK_Click
    End Sub

    ''' <summary>
    ''' Shows one lines-per-heat box per heat. Existing boxes keep their values; new heats take the
    ''' saved lines of session s (0 = none), else the lines still left of tpis, else lines.
    ''' </summary>
    Private Sub FillLinesPanel(ByVal flp As FlowLayoutPanel, ByVal nud As NumericUpDown, ByVal s As Integer, _
                               ByVal isFinal As Boolean, ByVal lines As Integer, ByVal tpis As Integer)
        Dim n As Integer = CInt(nud.Value)
        ' Each heat owns two controls, a label and then a box, so n heats need 2 * n controls;
        ' disposing the last control removes it from the panel, which is what lets the loop end.
        Do While flp.Controls.Count > 2 * n
            flp.Controls(flp.Controls.Count - 1).Dispose()
        Loop
        ' Counting starts after the existing pairs, so only new heats receive a value.
        For h As Integer = flp.Controls.Count \ 2 + 1 To n
            Dim value As Integer = lines
            If s > 0 AndAlso Comp.OssNumLines(s, h) > 0 Then
                value = Comp.OssNumLines(s, h)
            ElseIf tpis > 0 Then
                value = Math.Max(Math.Min(lines, tpis - (h - 1) * lines), 1)
            End If
            flp.Controls.Add(New Label With {.AutoSize = True, .Margin = New Padding(6, 6, 0, 0), _
                                             .Text = If(isFinal, ChrW(64 + h) & " Final:", "Semi-Final " & h & ":")})
            flp.Controls.Add(New NumericUpDown With {.Minimum = 1, .Maximum = MaxLines, .Width = 45, _
                                                     .Value = Math.Min(value, MaxLines)})
        Next
    End Sub

    Private Function LinesText(ByVal flp As FlowLayoutPanel) As String
        ' The boxes are read in panel order, which is heat order, giving one value per heat.
        Return String.Join(",", flp.Controls.OfType(Of NumericUpDown).Select(Function(c) CStr(c.Value)))
    End Function

    Private Sub frm_ConfFin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Before the dialog is shown, AccessibleName is read as an input flag; btn_OK_Click later
        ' overwrites it with the result.
        If AccessibleName = "True" Then
            lbl_Intro.Text = "The score sheets are opened for the first time. Please confirm the number of heats " _
                             & "and the lines per heat of the semi-finals and finals."
        Else
            lbl_Intro.Text = "Set the number of heats and the lines per heat of the semi-finals and finals."
        End If
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Comp.NumSemiFinals = 1 Then
            ' With lower finals the A and B finals come first, so at least one lower final needs 3 finals.
            If chbox_LowerFinals.Checked AndAlso nud_NumF.Value < 3 Then
                MessageBox.Show("Lower finals need at least 3 finals.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' CStr of a Boolean gives "True" or "False"; for example, "True,2,4" means lower
            ' finals, 2 semi-final heats and 4 finals.
            AccessibleName = CStr(chbox_LowerFinals.Checked) & "," & nud_NumSF.Value & "," & nud_NumF.Value
            ' The semi-final values come first, followed by the final values, in one list; the
            ' semi-final count in AccessibleName tells where the finals begin.
            AccessibleDescription = LinesText(flp_LinesSF) & "," & LinesText(flp_LinesF)
        Else
            AccessibleName = CStr(nud_NumF.Value)
            AccessibleDescription = LinesText(flp_LinesF)
        End If
        DialogResult = DialogResult.OK
    End Sub

End Class
