''' <summary>
''' Tells the user that a newer Version, Release or Fix of the program can be downloaded.
''' </summary>
Public Class frm_Dlg01
    Inherits Form

    ''' <param name="kind">"Version", "Release" or "Fix"</param>
    ''' <param name="release">The newest release as digits, e.g. "461" (version 4, release 6, fix 1).</param>
    Public Sub New(ByVal kind As String, ByVal release As String)
        Text = "New " & kind & " available"
        ClientSize = New Size(400, 130)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Dim lbl_Info As New Label With {.Location = New Point(12, 12), .Size = New Size(376, 70)}
        lbl_Info.Text = "A new " & kind & " is available: " &
                        String.Join(".", release.Select(Function(c) CStr(c))) & vbCrLf & vbCrLf &
                        "You are using " & sp_thisGP_Version & "." & sp_thisGP_Release & "." & sp_thisGP_Fix & "."
        Dim btn_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK,
                                       .Location = New Point(313, 92), .Size = New Size(75, 28)}
        Controls.AddRange({lbl_Info, btn_OK})
        AcceptButton = btn_OK
    End Sub

End Class
