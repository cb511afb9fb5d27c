''' <summary>
''' Score-sheet switches. AccessibleName carries six Booleans "TotalsOnly,PosMode,OSSCountBack,
''' OSSAutoUploadMode,AssistLiveStream,OSSTestMode" in and, after OK, out; AccessibleDescription
''' gives "session 1 started,last session closed". Cancel leaves AccessibleName unchanged.
''' </summary>
Public Class frm_OSSswitches
    Inherits System.Windows.Forms.Form

    Private ReadOnly chbox_Switch(5) As CheckBox

    Public Sub New()
        Dim captions() As String = {"Totals only (enter only the total of each heat)", _
                                    "Position mode (enter finishing positions instead of points)", _
                                    "Count back (resolve ties by count back)", _
                                    "Upload the current heat automatically", _
                                    "Assist live stream", _
                                    "Test mode"}
        InitDialog(Me, "Score Sheet Switches")
        For i As Integer = 0 To 5
            chbox_Switch(i) = Place(Me, New CheckBox, 12, 12 + 28 * i, captions(i))
        Next
        AddHandler AddOkCancel(Me).Click, AddressOf btn_OK_Click
    End Sub

    Private Sub frm_OSSswitches_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim states() As String = AccessibleName.Split(","c)
        Dim stage() As String = AccessibleDescription.Split(","c)
        For i As Integer = 0 To 5
            chbox_Switch(i).Checked = CBool(states(i))
        Next
        ' Totals only cannot change once session 1 has started, count back once the last session is closed.
        chbox_Switch(0).Enabled = Not CBool(stage(0))
        chbox_Switch(2).Enabled = Not CBool(stage(1))
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        AccessibleName = String.Join(",", chbox_Switch.Select(Function(c) CStr(c.Checked)))
    End Sub

End Class
