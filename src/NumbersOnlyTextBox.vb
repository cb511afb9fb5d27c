''' <summary>
''' Entry box of the score sheet: accepts only digits, one decimal separator ("." or ",", for split
''' points) and the editing keys. Pasted text is cleaned by VeryfyUserInputOSS when it arrives.
''' </summary>
Public Class NumbersOnlyTextBox
    Inherits System.Windows.Forms.TextBox

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Control characters are the editing keys: Backspace, Ctrl+C, Ctrl+V, Ctrl+X, Ctrl+Z...
        If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse
                ((e.KeyChar = "."c OrElse e.KeyChar = ","c) AndAlso Text.IndexOfAny({"."c, ","c}) < 0)) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

End Class
