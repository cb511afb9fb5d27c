''' <summary>
''' Asks whether a configuration change is applied and saved to the competition file. Returns OK
''' to save or Cancel; doNotShowAgain(0) reports the "do not show again" box.
''' </summary>
Public Class frm_SaveConfirm2
    Inherits System.Windows.Forms.Form

    Private ReadOnly _doNotShowAgain() As Boolean
    Private ReadOnly chbox_DoNotShowAgain As CheckBox

    ''' <summary>
    ''' callerName is the name of the asking form; info is an extra line, "N/A" for none.
    ''' </summary>
    Public Sub New(ByVal callerName As String, ByVal info As String, ByVal boxTitle As String, _
                   ByVal doNotShowAgain() As Boolean)
        _doNotShowAgain = doNotShowAgain
        InitDialog(Me, boxTitle)
        Dim msg As String = "The changes will be applied and the competition file will be saved." & vbCrLf & vbCrLf _
                            & "Press Save to continue or Cancel to leave everything as it was."
        If info <> "N/A" Then msg = info & vbCrLf & vbCrLf & msg
        Dim lbl = PlaceText(Me, msg, 12, 12, 380)
        chbox_DoNotShowAgain = Place(Me, New CheckBox, 12, lbl.Bottom + 10, "Do not show this message again")
        chbox_DoNotShowAgain.Checked = doNotShowAgain(0)
        AddOkCancel(Me, "Save")
    End Sub

    Private Sub frm_SaveConfirm2_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        _doNotShowAgain(0) = chbox_DoNotShowAgain.Checked
    End Sub

End Class
