''' <summary>
''' Layout helpers shared by the dialogs that build their controls in code.
''' </summary>
Friend Module DialogLayout

    Friend Sub InitDialog(ByVal f As Form, ByVal caption As String)
        f.Text = caption
        f.Font = New Font("Microsoft Sans Serif", 9.0!)
        f.FormBorderStyle = FormBorderStyle.FixedDialog
        f.MaximizeBox = False
        f.MinimizeBox = False
        f.ShowInTaskbar = False
        f.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Adds c to parent at (x, y), sets its text when given and returns it. Labels and check boxes
    ''' given a text size themselves.
    ''' </summary>
    Friend Function Place(Of T As Control)(ByVal parent As Control, ByVal c As T, ByVal x As Integer, ByVal y As Integer, _
                                           Optional ByVal text As String = Nothing) As T
        If text IsNot Nothing Then c.Text = text
        If text IsNot Nothing AndAlso (TypeOf c Is Label OrElse TypeOf c Is CheckBox) Then c.AutoSize = True
        c.Location = New Point(x, y)
        parent.Controls.Add(c)
        Return c
    End Function

    ''' <summary>
    ''' A label of the given width, as high as the word-wrapped text needs.
    ''' </summary>
    Friend Function PlaceText(ByVal parent As Control, ByVal text As String, ByVal x As Integer, ByVal y As Integer, _
                              ByVal width As Integer) As Label
        Dim lbl As New Label With {.Text = text, .Location = New Point(x, y)}
        lbl.Size = New Size(width, TextRenderer.MeasureText(text, parent.Font, New Size(width, 0), _
                                                            TextFormatFlags.WordBreak).Height + 4)
        parent.Controls.Add(lbl)
        Return lbl
    End Function

    ''' <summary>
    ''' A NumericUpDown for whole numbers; the value is clipped into min..max.
    ''' </summary>
    Friend Function PlaceNum(ByVal parent As Control, ByVal value As Integer, ByVal min As Integer, ByVal max As Integer, _
                             ByVal x As Integer, ByVal y As Integer) As NumericUpDown
        Dim n As New NumericUpDown With {.Minimum = min, .Maximum = max, .Width = 55}
        n.Value = Math.Min(Math.Max(value, min), max)
        Return Place(parent, n, x, y)
    End Function

    ''' <summary>
    ''' Adds OK and Cancel buttons below all controls of f (no Cancel when cancelText is Nothing),
    ''' sets AcceptButton and CancelButton, sizes the form to its controls and returns the OK button.
    ''' </summary>
    Friend Function AddOkCancel(ByVal f As Form, Optional ByVal okText As String = "OK", _
                                Optional ByVal cancelText As String = "Cancel") As Button
        Dim bottom As Integer = 0
        Dim right As Integer = 200
        For Each c As Control In f.Controls
            bottom = Math.Max(bottom, c.Bottom)
            right = Math.Max(right, c.Right)
        Next
        Dim ok = Place(f, New Button With {.DialogResult = DialogResult.OK, .Width = 90}, right - 90, bottom + 15, okText)
        f.AcceptButton = ok
        f.CancelButton = ok
        If cancelText IsNot Nothing Then
            ok.Left = right - 190
            f.CancelButton = Place(f, New Button With {.DialogResult = DialogResult.Cancel, .Width = 90}, _
                                   right - 90, bottom + 15, cancelText)
        End If
        f.ClientSize = New Size(right + 12, ok.Bottom + 12)
        Return ok
    End Function

End Module

''' <summary>
''' Shows a general message, one paragraph per element of the text array, with an OK button.
''' </summary>
Public Class frm_GenMsg
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal textLines() As String)
        InitDialog(Me, "Please Note")
        PlaceText(Me, String.Join(vbCrLf & vbCrLf, textLines), 12, 12, 460)
        AddOkCancel(Me, "OK", Nothing)
    End Sub

End Class
