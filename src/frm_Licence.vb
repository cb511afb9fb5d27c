''' <summary>
''' Help - Licence: shows the licence text with an OK button.
''' </summary>
Public Class frm_Licence
    Inherits Form

    Public Sub New()
        Text = "Licence"
        ClientSize = New Size(520, 360)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Dim tbox_Licence As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                                             .Location = New Point(12, 12), .Size = New Size(496, 296)}
        tbox_Licence.Text = "GamesPro Licence" & vbCrLf & vbCrLf &
            "You may install and use GamesPro to set up, run and score mounted games competitions, " &
            "and you may print and publish the results it produces." & vbCrLf & vbCrLf &
            "You may not sell the program or pass it on as part of another product." & vbCrLf & vbCrLf &
            "GamesPro is provided ""as is"", without warranty of any kind. The authors are not liable for " &
            "any loss or damage that comes from using it. Keep backups of your competitions."
        Dim btn_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK,
                                       .Location = New Point(433, 320), .Size = New Size(75, 28)}
        Controls.AddRange({tbox_Licence, btn_OK})
        AcceptButton = btn_OK
    End Sub

End Class
