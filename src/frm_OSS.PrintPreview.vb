' Builds printouts for the competition form. Label clicks pass a session or group number to the
' results printer, and three buttons produce a PDF of heat information pages for sessions,
' semi-finals or finals. PrintAddInfoCommen walks every group in the chosen range and every heat
' in it, adding one landscape page per heat. Font sizes and spacing on each page depend on how
' many lines the heat has, and entries are drawn in an individual, pair or team layout chosen by
' Comp.Type. Each page's graphics stays open until all pages exist, so headers and footers can
' carry the final page count before the document is saved to the print folder.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports GemBox.Spreadsheet
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Imports ZalvaRel.M3b


Partial Public Class frm_OSS
  Inherits System.Windows.Forms.Form


  ''' <summary>
  ''' Rounds to one decimal before truncating, so 12.96 becomes 13.0 and gives "13" rather than
  ''' "12"; the Double is converted to String on return.
  ''' </summary>
  Private Function IntegerPart(ByVal points As Double) As String
    Dim Temp As Double
    Temp = Math.Round(points, 1)
    Return Math.Truncate(Temp)
  End Function
  ''' <summary>
  ''' Returns the decimal part with its separator: 12.46 rounds to 12.5, minus 12 leaves 0.5, and
  ''' the text "0.5" from its second character on is ".5". A whole value such as 12.0 leaves 0,
  ''' whose text "0" yields an empty string.
  ''' </summary>
  Private Function FractionPart(ByVal points As Double) As String
    Dim Temp As Double, TempInteger As Integer
    Temp = Math.Round(points, 1)
    TempInteger = Math.Truncate(Temp)
    ' Rounding the difference again removes binary noise, such as 12.3 - 12 giving
    ' 0.30000000000000071, before the text is cut.
    Return Mid(Math.Round(Temp - TempInteger, 1), 2)
  End Function
  Private Sub lbl_PrintSession1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintSession1.Click
    PreviewSessionResults(1) 'Preview session results
  End Sub
  Private Sub lbl_PrintSession2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintSession2.Click
    PreviewSessionResults(2) 'Preview session results
  End Sub
  Private Sub lbl_PrintSession3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintSession3.Click
    PreviewSessionResults(3) 'Preview session results
  End Sub
  Private Sub lbl_PrintSession4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintSession4.Click
    PreviewSessionResults(4) 'Preview session results
  End Sub
  ''' <summary>
  ''' These labels pass a group number taken from Comp rather than a fixed session number; the
  ''' all-finals label passes the last final.
  ''' </summary>
  Private Sub lbl_PrintSemiFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintSemiFinal.Click
    PreviewSessionResults(Comp.FirstSemiFinal) 'Preview session results
  End Sub
  Private Sub lbl_PrintFinals1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintFinals1.Click
    PreviewSessionResults(Comp.FirstFinal) 'Preview session results
  End Sub
  Private Sub lbl_PrintFinalsAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_PrintFinalsAll.Click
    PreviewSessionResults(Comp.LastFinal) 'Preview session results

  End Sub
  ''' <summary>
  ''' Does nothing unless tpAutoTest is set; otherwise the number is handed to PrintSessionResults4
  ''' as text, together with Comp.UseNationalFlags.
  ''' </summary>
  Private Sub PreviewSessionResults(ByVal sessionNumber As Integer)
    If Not tpAutoTest Then
      Exit Sub
    End If
    ' The part alone, without the options dialog and the summary.
    PrintSessionResults4(False, CStr(sessionNumber), False, Comp.UseNationalFlags)
	End Sub
	''' <summary>
	''' Each button chooses which range of groups PrintAddInfoCommen pages through; the string must
	''' match one of the three cases there.
	''' </summary>
	Private Sub btn_PrintAddInfoSessions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintAddInfoSessions.Click
    PrintAddInfoCommen("Sessions")
  End Sub
  Private Sub btn_PrintAddInfoSemiFinals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintAddInfoSemiFinals.Click
    PrintAddInfoCommen("SemiFinals")
  End Sub
  Private Sub btn_PrintAddInfoFinals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintAddInfoFinals.Click
    PrintAddInfoCommen("Finals")
  End Sub


  ''' <summary>
  ''' SessionType picks both the group range and Description, which becomes the header text and the
  ''' PDF file name.
  ''' </summary>
  Private Sub PrintAddInfoCommen(ByVal SessionType As String)
    Dim Doc As PdfDocument
    'PDFsharp bug
    'The GFX array must be defined globally, so that numpages+1> actually printed pages otherwise the last page might be empty???
    Dim MaxPages As Integer
    ' Indexed from 1 to MaxPages, so slot 0 stays unused; each XGraphics stays open until the
    ' header and footer pass after all pages are built.
    Dim Gfx() As XGraphics                  'Graphics per page
    Dim ActualPages As Integer
    Dim Page As Integer
    Dim oPage As PdfPage
    Dim Group As Integer
    Dim Heat As Integer
    Dim First_Heat As Integer, Last_Heat As Integer, HeatStep As Integer
    Dim j As Integer, i As Integer
    Dim CurrentY As Integer
    Dim TopY As Integer
    Dim PaperWidth As Integer               'Pdfsharp changes this every time
    Dim PaperHeight As Integer
    Dim TopMargin As Integer, BottomMargin As Integer
    Dim ExtraBox As Integer = 20
    Dim PairIndent As Integer = 20
    Dim PaperNumLines As Integer
    Dim Pen As XPen                 'pen for line width
    Dim CurrentX As Integer, NegX As Integer
    Dim First As Integer, Last As Integer
    Dim Description As String
    Dim BoxWidth As Integer
    Dim SpaceRider2 As Integer
    Dim HeaderFont As XFont, FooterFont As XFont, NormalFont As XFont, ItalicFont As XFont, TinyFont As XFont
    Dim HeaderFont_Size As Integer, FooterFont_Size As Integer, NormalFont_Size As Integer, ItalicFont_Size As Integer, TinyFont_Size As Integer
    Dim LinePosY As Integer
    Dim NormalFont_SpaceLine As Integer, ItalicFont_SpaceLine As Integer, TinyFont_SpaceLine As Integer, TinyFont_SpaceRider As Integer
    Dim DescriptionText As String
    Dim rototation As Integer
    Dim BigFont As XFont
    Dim FontSize As Integer
    Dim NormalFont_Space As Integer
    Dim pt As XPoint
    Dim e As Exception
    Select Case SessionType
      Case "Sessions"
        First = Comp.FirstSession
        Last = Comp.LastSession
        Description = "Heat Info Sessions"
      Case "SemiFinals"
        First = Comp.FirstSemiFinal
        Last = Comp.LastSemiFinal
        Description = "Heat Info SemiFinals"
      Case "Finals"
        First = Comp.FirstFinal
        Last = Comp.LastFinal
        Description = "Heat Info Finals"
      Case Else
        MsgBox("Wrong input to PrintAddInfoCommen" + SessionType)
    End Select
    Doc = New PdfDocument
    Pen = New XPen(XColors.Gray, 1.5)
    For Group = First To Last
      Select Case SessionType
        Case "Sessions"
          First_Heat = 1
          Last_Heat = Comp.OssNumHeats(Group)
          HeatStep = 1
        Case "SemiFinals"
          First_Heat = 1
          Last_Heat = Comp.OssNumHeats(Group)
          HeatStep = 1
        Case "Finals"
          ' Finals are paged from the highest heat down to 1, so with three heats the pages come
          ' out as 3, 2, 1.
          First_Heat = Comp.OssNumHeats(Group)
          Last_Heat = 1
          HeatStep = -1
        Case Else
          MsgBox("Wrong input to PrintAddInfoCommen" + SessionType)
      End Select
      For Heat = First_Heat To Last_Heat Step HeatStep
        MaxPages = MaxPages + 1
        oPage = Doc.AddPage()
        ' ReDim Preserve grows the array by one slot per page and keeps the graphics of earlier
        ' pages, which the header and footer pass still needs.
        ReDim Preserve Gfx(MaxPages)
        Gfx(MaxPages) = XGraphics.FromPdfPage(oPage)
        ' PaperWidth, PaperHeight and TopMargin are read after this call to lay out the page.
        Call DefinePaper2(oPage, "Landscape", PaperWidth, PaperHeight, TopMargin, BottomMargin)
        'ReDefine PageSlots dimensions
        BoxWidth = Math.Round((PaperWidth - 2 * spPaperMargin - ExtraBox) / 5)
        SpaceRider2 = Math.Round((PaperWidth - 2 * spPaperMargin - ExtraBox) / 2)
        NegX = spPaperMargin
        PaperNumLines = Comp.OssNumLines(Group, Heat)
        'set line delta and entry for each line
        If PaperNumLines <= 6 Then
          TopY = TopMargin + 10
          HeaderFont_Size = 22      'doesn't depend on NumPerGroup
          FooterFont_Size = 18
          NormalFont_Size = 14     'depends on NumperGroup
          ItalicFont_Size = 14
          TinyFont_Size = 12
          ' LinePosY is 0 in every branch, so unit names are drawn with their top on the separator
          ' line's Y.
          LinePosY = Math.Round(FooterFont_Size * 0)
          NormalFont_Space = 10
          NormalFont_SpaceLine = 3
          ItalicFont_SpaceLine = 5
          TinyFont_SpaceLine = 3
          TinyFont_SpaceRider = 6
        ElseIf PaperNumLines <= 8 Then  'for 7
          TopY = TopMargin
          HeaderFont_Size = 20      'doesn't depend on NumPerGroup
          FooterFont_Size = 16
          NormalFont_Size = 12     'depends on NumperGroup
          ItalicFont_Size = 12
          TinyFont_Size = 10
          LinePosY = Math.Round(FooterFont_Size * 0)
          NormalFont_Space = 10
          NormalFont_SpaceLine = 0
          ItalicFont_SpaceLine = 6
          TinyFont_SpaceLine = 0
          TinyFont_SpaceRider = 3
        ElseIf PaperNumLines <= 10 Then
          TopY = TopMargin
          HeaderFont_Size = 16      'doesn't depend on NumPerGroup
          FooterFont_Size = 12
          NormalFont_Size = 9     'depends on NumperGroup
          ItalicFont_Size = 9
          TinyFont_Size = 8
          LinePosY = Math.Round(FooterFont_Size * 0)
          NormalFont_Space = 10
          NormalFont_SpaceLine = 0
          ItalicFont_SpaceLine = 6
          TinyFont_SpaceLine = 2
          TinyFont_SpaceRider = 3
        Else
          ' More than ten lines has no layout of its own.
          MsgBox("Invalid number of lines!")
        End If
        ' All five fonts are bold italic and are rebuilt for each page, because their sizes can
        ' change from heat to heat.
        HeaderFont = New XFont(spPaperFontName, HeaderFont_Size, XFontStyleEx.BoldItalic)
        FooterFont = New XFont(spPaperFontName, FooterFont_Size, XFontStyleEx.BoldItalic)
        NormalFont = New XFont(spPaperFontName, NormalFont_Size, XFontStyleEx.BoldItalic)
        ItalicFont = New XFont(spPaperFontName, ItalicFont_Size, XFontStyleEx.BoldItalic)
        TinyFont = New XFont(spPaperFontName, TinyFont_Size, XFontStyleEx.BoldItalic)
        'print the heat title
        CurrentX = NegX
        CurrentY = TopY
        ' Session pages put the session description before the heat description; semi-final and
        ' final pages show the heat description alone.
        If Comp.isSession(Group) Then
          DescriptionText = Comp.SessionDesc(Group, False, False) + ", " + Comp.HeatDesc(Group, Heat, Comp.OssNumHeats(Group), True, False, True, False)
        ElseIf Comp.isSemiFinal(Group) Then
          DescriptionText = Comp.HeatDesc(Group, Heat, Comp.OssNumHeats(Group), True, False, True, False)
        ElseIf Comp.isFinal(Group) Then
          DescriptionText = Comp.HeatDesc(Group, Heat, Comp.OssNumHeats(Group), True, False, True, False)
        End If
        Gfx(MaxPages).DrawString(ValPrtTxt(DescriptionText), HeaderFont, XBrushes.Black, spPaperMargin, CurrentY, XStringFormats.TopLeft)
        ' The title takes its font size plus NormalFont_Space, which is 22 + 10 = 32 points when a
        ' heat has six or fewer lines.
        CurrentY = CurrentY + HeaderFont_Size + NormalFont_Space
        Select Case Comp.Type
          Case "Ind"
            ' Each entry starts with a gray separator line, then the unit name at the left, its
            ' riding colours in blue 400 points to the right, and the pony name indented 50 points
            ' below.
            For j = 1 To Comp.OssNumLines(Group, Heat)
              Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)
              Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssUnitName(Group, Heat, j)), FooterFont, XBrushes.Black, CurrentX, CurrentY - LinePosY, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_SpaceLine
              Gfx(MaxPages).DrawString("Riding Colours: " + Comp.OssRidingColor(Group, Heat, j), NormalFont, XBrushes.Blue, CurrentX + 400, CurrentY + 10, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_Size + ItalicFont_SpaceLine
              Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssPonyName(Group, Heat, j, 1)), TinyFont, XBrushes.Black, CurrentX + 50, CurrentY, XStringFormats.TopLeft)
              CurrentY = CurrentY + ItalicFont_Size + TinyFont_SpaceRider
            Next
            ' Closes the last entry with a separator line.
            Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)
          Case "Pair"
            For j = 1 To Comp.OssNumLines(Group, Heat)
              Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)
              Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssUnitName(Group, Heat, j)), FooterFont, XBrushes.Black, CurrentX, CurrentY - LinePosY, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_SpaceLine
              Gfx(MaxPages).DrawString("Riding Colours: " + Comp.OssRidingColor(Group, Heat, j), NormalFont, XBrushes.Blue, CurrentX + 400, CurrentY + 3, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_Size + ItalicFont_SpaceLine
              ' Places two riders side by side, each followed by its pony 150 points further
              ' right; the second rider starts SpaceRider2 to the right of the first.
              For i = 1 To 2
                Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssRiderName(Group, Heat, j, i)), ItalicFont, XBrushes.Black, CurrentX + PairIndent + (i - 1) * SpaceRider2, CurrentY, XStringFormats.TopLeft)
                Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssPonyName(Group, Heat, j, i)), TinyFont, XBrushes.Black, CurrentX + PairIndent + 150 + (i - 1) * SpaceRider2, CurrentY, XStringFormats.TopLeft)
              Next
              CurrentY = CurrentY + ItalicFont_Size + TinyFont_SpaceRider
            Next
            Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)
          Case "Team"
            ' Team entries use two text rows: five rider names across the BoxWidth columns, then
            ' their five ponies beneath, with the trainer placed at 500. At ten lines each entry
            ' advances 0 + 9 + 6 + 9 + 2 + 9 + 3 = 38 points.
            For j = 1 To Comp.OssNumLines(Group, Heat)
              Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)
              Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssUnitName(Group, Heat, j)), FooterFont, XBrushes.Black, CurrentX, CurrentY - LinePosY, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_SpaceLine
              Gfx(MaxPages).DrawString("Riding Colours: " + Comp.OssRidingColor(Group, Heat, j), NormalFont, XBrushes.Blue, CurrentX + 200, CurrentY + 3, XStringFormats.TopLeft)
              Gfx(MaxPages).DrawString("Trainer: " + Comp.OssTrainerName(Group, Heat, j), ItalicFont, XBrushes.Blue, CurrentX + 500, CurrentY + 3, XStringFormats.TopLeft)
              CurrentY = CurrentY + NormalFont_Size + ItalicFont_SpaceLine
              For i = 1 To 5
                Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssRiderName(Group, Heat, j, i)), ItalicFont, XBrushes.Black, CurrentX + ExtraBox + (i - 1) * BoxWidth, CurrentY, XStringFormats.TopLeft)
              Next
              CurrentY = CurrentY + ItalicFont_Size + TinyFont_SpaceLine
              For i = 1 To 5
                Gfx(MaxPages).DrawString(ValPrtTxt(Comp.OssPonyName(Group, Heat, j, i)), TinyFont, XBrushes.Black, CurrentX + ExtraBox + (i - 1) * BoxWidth, CurrentY, XStringFormats.TopLeft)
              Next
              CurrentY = CurrentY + ItalicFont_Size + TinyFont_SpaceRider
            Next
            Gfx(MaxPages).DrawLine(Pen, CurrentX, CurrentY, PaperWidth - spPaperMargin, CurrentY)

        End Select
        'mark the lower final with DO NOT USE
        If Comp.isFinal(Group) And Comp.LowerFinals And Heat = Comp.B_FinalNum Then
          FontSize = 72
          BigFont = New XFont(spPaperFontName, FontSize, XFontStyleEx.Bold)
          rototation = -10
          pt = New XPoint(200, 400)
          ' The page's graphics is disposed and reopened so the rotation applies only to a fresh
          ' XGraphics. It is then disposed and reopened again, so the header and footer drawn
          ' later are not rotated. Reopening on the same page keeps what was already drawn.
          Gfx(MaxPages).Dispose()
          Gfx(MaxPages) = XGraphics.FromPdfPage(oPage)
          ' Rotates 10 degrees about (200, 400), the same point where the stamp text is anchored.
          Gfx(MaxPages).RotateAtTransform(rototation, pt)
          Gfx(MaxPages).DrawString("DO NOT USE!", BigFont, XBrushes.Black, pt)
          Gfx(MaxPages).Dispose()
          Gfx(MaxPages) = XGraphics.FromPdfPage(oPage)
        End If
      Next
    Next

    ' Headers and footers are drawn only now, so WritePaperFooter2 gets the final total along with
    ' each page number.
    ActualPages = MaxPages
    For Page = 1 To ActualPages
      WritePaperHeader5(Gfx(Page), Description, True, True)
      ' PaperWidth and PaperHeight are those of the last page prepared; DefinePaper2 was asked for
      ' landscape on every page.
      WritePaperFooter2(Gfx(Page), Page, ActualPages, PaperWidth, PaperHeight)
    Next
    ' Any failure in creating the folder, saving or dumping the logos is shown as a message and
    ' not rethrown, and the confirmation is then skipped.
    Try
      'create folders if they do not exist
      Directory.CreateDirectory(spFullPrintFolderName)
      ' The folder name is joined directly to Description, so spFullPrintFolderName must end in a
      ' path separator; spFullPrintName, shared by the form, keeps the path of the last saved
      ' file.
      spFullPrintName = spFullPrintFolderName + Description + ".pdf"
      Doc.Save(spFullPrintName)
      DumpLogosToFile(Description)
      MsgBox("The " + Description + " has been printed to " + spFullPrintName)
    Catch e
      MsgBox(e.Message)
    End Try
  End Sub
End Class
