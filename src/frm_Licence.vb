''' <summary>
''' Help - Licence: shows the licence text with an OK button. The text is a missing resource: a one-line placeholder stands in for it.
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
        tbox_Licence.Text = "The licence text belongs here."
        Dim btn_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK,
                                       .Location = New Point(433, 320), .Size = New Size(75, 28)}
        Controls.AddRange({tbox_Licence, btn_OK})
        AcceptButton = btn_OK
    End Sub

End Class
