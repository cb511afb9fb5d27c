''' <summary>
''' Lists the predefined hat colours (spPreDefHatColSeq*, from index 1). In "Choose" mode OK returns
''' the selected colour's name, short code and colour at index 0 of the three arrays.
''' </summary>
Public Class frm_PreDefCols
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are the caller's own arrays, held by reference. OK writes the choice into element 0 of
    ''' each, so the caller reads it there after the dialog closes.
    ''' </summary>
    Private ReadOnly _colNames() As String
    Private ReadOnly _colShort() As String
    Private ReadOnly _cols() As Color
    Private ReadOnly lbox_Colours As ListBox

    Public Sub New(ByVal mode As String, ByVal colNames() As String, ByVal colShort() As String, ByVal cols() As Color)
        _colNames = colNames
        _colShort = colShort
        _cols = cols
        ' The mode only changes the caption. OK writes into the arrays in either mode.
        InitDialog(Me, If(mode = "Choose", "Choose a Hat Colour", "Predefined Colours"))
        ' The height fits every listed colour with no scrolling. Entry 0 is skipped, so for
        ' example 9 names give 8 rows of 22 px plus 6, which is 182 px.
        lbox_Colours = Place(Me, New ListBox With {.DrawMode = DrawMode.OwnerDrawFixed, .ItemHeight = 22, _
                                                   .Size = New Size(240, 22 * (spPreDefHatColSeqName.Length - 1) + 6)}, 12, 12)
        ' List index i matches index i + 1 of the spPreDefHatColSeq* arrays, which is why DrawItem
        ' and OK both add 1.
        lbox_Colours.Items.AddRange(spPreDefHatColSeqName.Skip(1).ToArray())
        lbox_Colours.SelectedIndex = 0
        AddHandler lbox_Colours.DrawItem, AddressOf lbox_Colours_DrawItem
        Dim btn_OK = AddOkCancel(Me)
        AddHandler btn_OK.Click, AddressOf btn_OK_Click
        AddHandler lbox_Colours.DoubleClick, Sub() btn_OK.PerformClick()
    End Sub

    ''' <summary>
    ''' Draws a colour swatch, the name and the short code of each colour.
    ''' </summary>
    Private Sub lbox_Colours_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        ' DrawItem can arrive with Index -1, for example when the list is empty, and then there is
        ' no colour to draw.
        If e.Index < 0 Then Exit Sub
        e.DrawBackground()
        ' The swatch is 40 px wide and inset 3 px on each side, so a 22 px item gives it a height
        ' of 16 px.
        Dim swatch As New Rectangle(e.Bounds.X + 3, e.Bounds.Y + 3, 40, e.Bounds.Height - 6)
        Using b As New SolidBrush(spPreDefHatColSeqColour(e.Index + 1))
            e.Graphics.FillRectangle(b, swatch)
        End Using
        e.Graphics.DrawRectangle(Pens.Black, swatch)
        TextRenderer.DrawText(e.Graphics, spPreDefHatColSeqName(e.Index + 1) & " (" & spPreDefHatColSeqShortCode(e.Index + 1) & ")", e.Font, _
                              New Point(swatch.Right + 8, e.Bounds.Y + 3), e.ForeColor)
        e.DrawFocusRectangle()
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Selecting the first row, index 0, returns colour entry 1.
        Dim i As Integer = lbox_Colours.SelectedIndex + 1
        _colNames(0) = spPreDefHatColSeqName(i)
        _colShort(0) = spPreDefHatColSeqShortCode(i)
        _cols(0) = spPreDefHatColSeqColour(i)
    End Sub

End Class
