' Sets the captions and visibility of the form's open and close buttons. The two caption functions
' turn a space-separated text into a multi-line label by swapping spaces for "\n" escapes and then
' unescaping them. ResetOpenCloseButtonStatus hides both heat buttons and then shows at most one
' of them. Which one depends on whether Comp classifies the round as a session, semi-final or
' final, and on the heat's status.
Imports System.Text.RegularExpressions

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------
    'googled to find Regex.Unescape(str)
    Private Function CloseRaceButtonText() As String
        ' Counts the spaces in the text. Exactly one space yields a two-line caption, so "A B"
        ' becomes "A", a line break, then "B".
        Dim newCharCount As Integer = txtF05T321.ToCharArray.Count(Function(c As Char) c = " ")
        If newCharCount = 1 Then
            ' Regex.Unescape turns each literal "\n" into a real line break. Any other backslash
            ' sequence already in the text would also be interpreted.
            Return Regex.Unescape(txtF05T321.Replace(" ", "\n"))
        Else
            ' Any other space count falls back to this fixed two-line error caption.
            Return Regex.Unescape("LGU\nERROR")
        End If
    End Function
    '--- googled to find Regex.Unescape(str)
    Private Function CloseAllRacesButtonText() As String
        Dim newCharCount As Integer = txtF05T322.ToCharArray.Count(Function(c As Char) c = " ")
        ' This caption needs exactly two spaces, which produces three lines.
        If newCharCount = 2 Then
            Return Regex.Unescape(txtF05T322.Replace(" ", "\n"))
        Else
            Return Regex.Unescape("LGU\nERROR")
        End If
    End Function

    '----------------------------------------------------------------------
    Private Sub ResetOpenCloseButtonStatus(ByVal cS As Integer, ByVal cH As Integer)
        ' Both buttons are hidden first, so any unmatched status or round type leaves them both
        ' hidden.
        btn_OpenHeat.Visible = False
        btn_CloseHeat.Visible = False

        'Open & Close logic
        If Comp.isSession(cS) Then
            If Comp.OssHS(cS, cH) = HeatStatus.Active Then
                btn_CloseHeat.Visible = True
                btn_CloseHeat.Text = "Close this Heat"
                ' In auto-test mode the close caption is the same for every round type.
                If tpAutoTest Then btn_CloseHeat.Text = "Close_Heat"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.Closed Or Comp.OssHS(cS, cH) = HeatStatus.ClosedSorted Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Heat"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.NotOpenedYet Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Heat"
            Else
                ' For an unrecognised status, only a message is shown and neither button appears.
                MsgBox("Internal Error in LoadHeat! Heat Status not found (1).")
            End If
        ElseIf Comp.isSemiFinal(cS) Then
            If Comp.OssHS(cS, cH) = HeatStatus.Active Then
                btn_CloseHeat.Visible = True
                btn_CloseHeat.Text = "Close this Semi-Final"
                If tpAutoTest Then btn_CloseHeat.Text = "Close_Heat"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.Closed Or Comp.OssHS(cS, cH) = HeatStatus.ClosedSorted Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Semi-Final"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.NotOpenedYet Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Semi-Final"
            Else
                MsgBox("Internal Error in LoadHeat! Heat Status not found (2).")
            End If
        ElseIf Comp.isFinal(cS) Then
            If Comp.OssHS(cS, cH) = HeatStatus.Active Then
                btn_CloseHeat.Visible = True
                btn_CloseHeat.Text = "Close this Final"
                If tpAutoTest Then btn_CloseHeat.Text = "Close_Heat"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.Closed Or Comp.OssHS(cS, cH) = HeatStatus.ClosedSorted Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Final"
            ElseIf Comp.OssHS(cS, cH) = HeatStatus.NotOpenedYet Then
                btn_OpenHeat.Visible = True
                btn_OpenHeat.Text = "Open this Final"
            Else
                MsgBox("Internal Error in LoadHeat! Heat Status not found (3).")
            End If
        Else
            MsgBox("Internal Error in LoadHeat! Session type not found.")
        End If
    End Sub

End Class
