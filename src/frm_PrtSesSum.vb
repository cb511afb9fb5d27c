''' <summary>
''' Chooses what a session summary contains. tC(0) is True for a print and False for an upload;
''' tC(1) and tC(2) offer team abbreviations and national flags, whose choices start from and are
''' returned in tB(1) and tB(2) on OK.
''' </summary>
Public Class frm_PrtSesSum
    Inherits System.Windows.Forms.Form

    Private ReadOnly _tB() As Boolean
    Private ReadOnly chbox_Option(2) As CheckBox

    Public Sub New(ByVal tB() As Boolean, ByVal tC() As Boolean)
        Dim captions() As String = {"", "Use team abbreviations instead of names", "Show national flags"}
        Dim y As Integer = 12
        _tB = tB
        InitDialog(Me, If(tC(0), "Print Session Summary", "Upload Session Summary"))
        Dim lbl = PlaceText(Me, If(tC(0), "Print", "Upload") & " the session summary with these options:", 12, y, 320)
        y = lbl.Bottom + 8
        For i As Integer = 1 To 2
            chbox_Option(i) = New CheckBox With {.Checked = tB(i)}
            ' Options the competition does not use are not offered.
            If tC(i) Then
                Place(Me, chbox_Option(i), 20, y, captions(i))
                y += 28
            End If
        Next
        AddHandler AddOkCancel(Me, If(tC(0), "Print", "Upload")).Click, AddressOf btn_OK_Click
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        _tB(1) = chbox_Option(1).Checked
        _tB(2) = chbox_Option(2).Checked
    End Sub

End Class
