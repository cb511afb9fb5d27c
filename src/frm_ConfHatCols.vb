''' <summary>
''' Sets the hat colour of lines 1 to numLines of this competition ("ThisComp" mode, the only one
''' used). The colours come from and, on OK, go to Comp.OSSTPIHatColName/ShortCode/Color, and the
''' competition file is saved.
''' </summary>
Public Class frm_ConfHatCols
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The arrays are sized numLines + 1, with index 0 unused, so line l is stored at index l.
    ''' </summary>
    Private ReadOnly _names() As String
    Private ReadOnly _shortCodes() As String
    Private ReadOnly _colours() As Color
    Private ReadOnly lbl_Colour() As Label

    Public Sub New(ByVal mode As String, ByVal numLines As Integer)
        ReDim _names(numLines), _shortCodes(numLines), _colours(numLines), lbl_Colour(numLines)
        InitDialog(Me, "Hat Colours of this Competition")
        For l As Integer = 1 To numLines
            Dim y As Integer = 12 + 32 * (l - 1)
            Place(Me, New Label, 12, y + 5, "Line " & l & ":")
            lbl_Colour(l) = Place(Me, New Label With {.AutoSize = False, .Size = New Size(180, 24), _
                                                      .BorderStyle = BorderStyle.FixedSingle, _
                                                      .TextAlign = ContentAlignment.MiddleCenter}, 80, y)
            ' Tag carries the line number, so one click handler serves every line's button.
            Dim btn = Place(Me, New Button With {.Width = 90, .Tag = l}, 270, y, "Change...")
            AddHandler btn.Click, AddressOf btn_Change_Click
            ShowColour(l, Comp.OSSTPIHatColName(l), Comp.OSSTPIHatColShortCode(l), Comp.OSSTPIHatColor(l))
        Next
        Dim btn_Seq = Place(Me, New Button With {.Width = 250}, 80, 12 + 32 * numLines, "Use the predefined sequence")
        AddHandler btn_Seq.Click, AddressOf btn_Seq_Click
        AddHandler AddOkCancel(Me).Click, AddressOf btn_OK_Click
    End Sub

    Private Sub ShowColour(ByVal l As Integer, ByVal name As String, ByVal shortCode As String, ByVal colour As Color)
        _names(l) = name
        _shortCodes(l) = shortCode
        _colours(l) = colour
        lbl_Colour(l).BackColor = colour
        ' Dark colours get white text.
        lbl_Colour(l).ForeColor = If(colour.GetBrightness < 0.4, Color.White, Color.Black)
        lbl_Colour(l).Text = name & If(String.IsNullOrEmpty(shortCode), "", " (" & shortCode & ")")
    End Sub

    Private Sub btn_Change_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim l As Integer = CInt(CType(sender, Button).Tag)
        ' One-element arrays are handed to frm_PreDefCols in "Choose" mode, and element 0 of each
        ' is read only after OK.
        Dim colNames(0), colShort(0) As String
        Dim cols(0) As Color
        Using f As New frm_PreDefCols("Choose", colNames, colShort, cols)
            If f.ShowDialog(Me) = DialogResult.OK Then ShowColour(l, colNames(0), colShort(0), cols(0))
        End Using
    End Sub

    Private Sub btn_Seq_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Stops at the smaller of the two upper bounds, so lines beyond the length of the sequence
        ' keep their colours.
        For l As Integer = 1 To Math.Min(_names.GetUpperBound(0), spPreDefHatColSeqName.GetUpperBound(0))
            ShowColour(l, spPreDefHatColSeqName(l), spPreDefHatColSeqShortCode(l), spPreDefHatColSeqColour(l))
        Next
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Every line is written back, including unchanged ones, before the competition file is
        ' saved to sp_CompFileName.
        For l As Integer = 1 To _names.GetUpperBound(0)
            Comp.OSSTPIHatColName(l) = _names(l)
            Comp.OSSTPIHatColShortCode(l) = _shortCodes(l)
            Comp.OSSTPIHatColor(l) = _colours(l)
        Next
        WriteCompFile(sp_CompFileName)
    End Sub

End Class
