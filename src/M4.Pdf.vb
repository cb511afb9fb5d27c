Imports PdfSharp.Drawing

''' <summary>
''' Helpers of the PDF prints: the A4 page, its header and footer, text widths, font sizes, the
''' printable text of values and the paper score sheets.
''' </summary>
Partial Public Module M4

    Private spMeasureGfx As XGraphics

    ''' <summary>
    ''' Sets the PDFsharp font resolver once: PaperFontResolver (DejaVu Sans), with the failsafe
    ''' fonts that PDFsharp ships as fallback. Returns False when PDFsharp refuses the change.
    ''' </summary>
    Public Function EnsureFontResolver() As Boolean
        Try
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then
                PdfSharp.Fonts.GlobalFontSettings.FontResolver = New PaperFontResolver
                PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function PaperFont(ByVal fontName As String, ByVal fontSize As Double, ByVal bold As Boolean, ByVal italic As Boolean) As XFont
        EnsureFontResolver()
        Dim pStyle As XFontStyleEx = XFontStyleEx.Regular
        If bold Then pStyle = pStyle Or XFontStyleEx.Bold
        If italic Then pStyle = pStyle Or XFontStyleEx.Italic
        Return New XFont(fontName, fontSize, pStyle)
    End Function

    Private Function TextWidth(ByVal text As String, ByVal font As XFont) As Integer
        If text = "" Then Return 0
        If spMeasureGfx Is Nothing Then
            spMeasureGfx = XGraphics.CreateMeasureContext(New XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards)
        End If
        Return CInt(Math.Ceiling(spMeasureGfx.MeasureString(text, font).Width))
    End Function

    ''' <summary>
    ''' The width in points of the text printed in the given font.
    ''' </summary>
    Public Function PDFSharpTextWidth(ByVal text As String, ByVal fontName As String, ByVal fontSize As Double,
                                      ByVal bold As Boolean, ByVal italic As Boolean) As Integer
        Return TextWidth(text, PaperFont(fontName, fontSize, bold, italic))
    End Function

    ''' <summary>
    ''' The largest size, from maxSize down in steps of 1, at which the text fits between the logos
    ''' of a portrait A4 header. info tells the width used and available at that size.
    ''' </summary>
    Public Function FontSizeToUse(ByVal text As String, ByVal fontName As String, ByVal maxSize As Single,
                                  ByVal bold As Boolean, ByVal italic As Boolean, ByRef info As String) As Single
        Dim pAvailable As Integer = CInt(PdfSharp.PageSizeConverter.ToSize(PdfSharp.PageSize.A4).Width) - 2 * (spPaperMargin + spPaperLogoSize + 10)
        Dim pSize As Single = maxSize
        Dim pWidth As Integer = PDFSharpTextWidth(text, fontName, pSize, bold, italic)
        Do While pWidth > pAvailable AndAlso pSize > 1
            pSize -= 1
            pWidth = PDFSharpTextWidth(text, fontName, pSize, bold, italic)
        Loop
        info = pWidth & " of " & pAvailable & " points at size " & pSize
        Return pSize
    End Function

    ''' <summary>
    ''' The name as it fits into maxWidth points: cut at the end and closed with "...".
    ''' </summary>
    Public Function ShortenedNamePDF(ByVal name As String, ByVal font As XFont, ByVal maxWidth As Integer) As String
        Dim pName As String = ValPrtTxt(name)
        If TextWidth(pName, font) <= maxWidth Then Return pName
        Do While pName.Length > 0 AndAlso TextWidth(pName & "...", font) > maxWidth
            pName = pName.Substring(0, pName.Length - 1)
        Loop
        Return pName.TrimEnd() & "..."
    End Function

    ''' <summary>
    ''' The printable text of a value: Nothing gives "", and tabs and line breaks become one space.
    ''' </summary>
    Public Function ValPrtTxt(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return System.Text.RegularExpressions.Regex.Replace(CStr(value), "[\t\r\n]+", " ")
    End Function

    ''' <summary>
    ''' The number with the given decimals (a point as separator), padded with fillChar to
    ''' totalWidth characters on the left (alignRight) or on the right. blankZero prints 0 as blanks.
    ''' </summary>
    Public Function PrepareNumForPrint2(ByVal number As Double, ByVal fillChar As Char, ByVal decimals As Integer,
                                        ByVal alignRight As Boolean, ByVal totalWidth As Integer, ByVal blankZero As Boolean) As String
        Dim pText As String = ""
        If Not (blankZero And number = 0) Then pText = number.ToString("F" & decimals, Globalization.CultureInfo.InvariantCulture)
        If alignRight Then Return pText.PadLeft(totalWidth, fillChar)
        Return pText.PadRight(totalWidth, fillChar)
    End Function

    ''' <summary>
    ''' Makes the page A4 in the orientation "Portrait" or "Landscape" and returns its size and the
    ''' room between the header (WritePaperHeader5) and the footer (WritePaperFooter2).
    ''' </summary>
    Public Sub DefinePaper2(ByVal page As PdfSharp.Pdf.PdfPage, ByVal orientation As String, ByRef width As Integer,
                            ByRef height As Integer, ByRef minTop As Integer, ByRef minBot As Integer)
        EnsureFontResolver()
        page.Size = PdfSharp.PageSize.A4
        If orientation = "Landscape" Then
            page.Orientation = PdfSharp.PageOrientation.Landscape
        Else
            page.Orientation = PdfSharp.PageOrientation.Portrait
        End If
        width = CInt(page.Width.Point)
        height = CInt(page.Height.Point)
        minTop = spPaperMargin + spPaperHeaderHeight
        minBot = height - spPaperMargin - spPaperFooterHeight
    End Sub

    ''' <summary>
    ''' The logo file of the header: the competition's own, else the default logo.
    ''' </summary>
    Private Function HeaderLogo(ByVal left As Boolean) As String
        Dim pFile As String = If(left, Comp.UpperLeftLogo, Comp.UpperRightLogo)
        If pFile = "" AndAlso DefaultLogos IsNot Nothing Then pFile = If(left, DefaultLogos.Left, DefaultLogos.Right)
        Return pFile
    End Function

    ''' <summary>
    ''' Draws the image scaled into the logo square at x, y. A missing or unreadable file leaves the
    ''' square blank.
    ''' </summary>
    Private Sub DrawImageInBox(ByVal gfx As XGraphics, ByVal file As String, ByVal x As Double, ByVal y As Double, ByVal boxWidth As Double, ByVal boxHeight As Double)
        If file = "" OrElse Not IO.File.Exists(file) Then Exit Sub
        Try
            Using pImage As XImage = XImage.FromFile(file)
                Dim pScale As Double = Math.Min(boxWidth / pImage.PointWidth, boxHeight / pImage.PointHeight)
                gfx.DrawImage(pImage, x + (boxWidth - pImage.PointWidth * pScale) / 2, y + (boxHeight - pImage.PointHeight * pScale) / 2,
                              pImage.PointWidth * pScale, pImage.PointHeight * pScale)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws the header: the logos in the upper corners, the competition name (at
    ''' spPaperFontSizeCompNameReduced), its place and date, the document type and a rule above minTop.
    ''' </summary>
    Public Sub WritePaperHeader5(ByVal gfx As XGraphics, ByVal docType As String, ByVal showCompInfo As Boolean, ByVal showLogos As Boolean)
        Dim pWidth As Double = gfx.PdfPage.Width.Point
        Dim pY As Double = spPaperMargin
        Dim pInfo As String = ""
        If showLogos Then
            DrawImageInBox(gfx, HeaderLogo(True), spPaperMargin, pY, spPaperLogoSize, spPaperLogoSize)
            DrawImageInBox(gfx, HeaderLogo(False), pWidth - spPaperMargin - spPaperLogoSize, pY, spPaperLogoSize, spPaperLogoSize)
        End If
        If showCompInfo Then
            Dim pNameSize As Single = spPaperFontSizeCompNameReduced
            If pNameSize <= 0 Then pNameSize = FontSizeToUse(Comp.Name, spPaperFontName, spPaperFontSizeCompName, True, True, pInfo)
            gfx.DrawString(ValPrtTxt(Comp.Name), PaperFont(spPaperFontName, pNameSize, True, True), XBrushes.Black, pWidth / 2, pY + (spPaperFontSizeCompName - pNameSize) * 0.6, XStringFormats.TopCenter)
            pY += spPaperFontSizeCompName * 1.2
            gfx.DrawString(ValPrtTxt(Comp.Location & ", " & Comp.Duration), PaperFont(spPaperFontName, spPaperFontSizePlaceDate, True, True),
                           XBrushes.Black, pWidth / 2, pY, XStringFormats.TopCenter)
        Else
            pY += spPaperFontSizeCompName * 1.2
        End If
        pY += spPaperFontSizePlaceDate * 1.3
        gfx.DrawString(ValPrtTxt(docType), PaperFont(spPaperFontName, spPaperFontSizeDocType, True, True), XBrushes.Blue, pWidth / 2, pY, XStringFormats.TopCenter)
        pY = spPaperMargin + spPaperHeaderHeight - 5
        gfx.DrawLine(XPens.Gray, spPaperMargin, pY, pWidth - spPaperMargin, pY)
    End Sub

    ''' <summary>
    ''' Draws the footer below minBot: a rule, "Page x of n", the print time and the program version.
    ''' </summary>
    Public Sub WritePaperFooter2(ByVal gfx As XGraphics, ByVal pageNum As Integer, ByVal numPages As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim pFont As XFont = PaperFont(spPaperFontName, spPaperFontSizeFooter, False, True)
        Dim pY As Double = height - spPaperMargin - spPaperFooterHeight + 5
        gfx.DrawLine(XPens.Gray, spPaperMargin, pY, width - spPaperMargin, pY)
        pY += 4
        gfx.DrawString("Page " & pageNum & " of " & numPages, pFont, XBrushes.Black, spPaperMargin, pY, XStringFormats.TopLeft)
        gfx.DrawString("Printed " & Now.ToString("yyyy-MM-dd HH:mm"), pFont, XBrushes.Black, width / 2, pY, XStringFormats.TopCenter)
        gfx.DrawString("Version " & sp_thisGP_VersionReleaseFix, pFont, XBrushes.Black,
                       width - spPaperMargin, pY, XStringFormats.TopRight)
    End Sub

    ''' <summary>
    ''' Test dump (tpAutoTest): the left and right logo files of the print docName go to
    ''' "docName Logos.txt" in the print folder.
    ''' </summary>
    Public Sub DumpLogosToFile(ByVal docName As String)
        If Not tpAutoTest Then Exit Sub
        IO.File.WriteAllLines(spFullPrintFolderName & docName & " Logos.txt", {HeaderLogo(True), HeaderLogo(False)})
    End Sub

    ''' <summary>
    ''' Prints the paper score sheets, one landscape page a heat, to "title.pdf" in the print folder.
    ''' "All Sessions and Finals", "SemiFinals Only" and "Finals Only" give empty sheets to fill in
    ''' by hand; "Including Results" gives every part with the scores entered so far.
    ''' </summary>
    Public Sub CommenPrintPaperScoreSheet(ByVal printType As String)
        Dim pFirst As Integer = 1, pLast As Integer = Comp.LastFinal
        Dim pTitle As String = "Score Sheets"
        Dim pResults As Boolean = (printType = "Including Results")
        Select Case printType
            Case "SemiFinals Only"
                pFirst = Comp.FirstSemiFinal : pLast = Comp.LastSemiFinal : pTitle = "Score Sheets SemiFinals"
            Case "Finals Only"
                pFirst = Comp.FirstFinal : pTitle = "Score Sheets Finals"
            Case "Including Results"
                pTitle = "Score Sheets with Results"
        End Select

        Dim pDoc As New PdfSharp.Pdf.PdfDocument
        Dim pGfx As New List(Of XGraphics)
        Dim pWidth, pHeight, pMinTop, pMinBot As Integer
        Dim pHeadFont As XFont = PaperFont(spPaperFontName, 16, True, True)
        Dim pRaceFont As XFont = PaperFont(spPaperFontName, 9, True, False)
        Dim pNameFont As XFont = PaperFont(spPaperFontName, 11, True, False)
        Dim pSmallFont As XFont = PaperFont(spPaperFontName, 8, False, True)
        Dim pNameW As Integer = 180, pHeadH As Integer = 80, pFlagW As Integer = 20, pFlagH As Integer = 12

        For S As Integer = pFirst To pLast
            For H As Integer = 1 To Comp.OssNumHeats(S)
                Dim pPage As PdfSharp.Pdf.PdfPage = pDoc.AddPage()
                DefinePaper2(pPage, "Landscape", pWidth, pHeight, pMinTop, pMinBot)
                Dim gfx As XGraphics = XGraphics.FromPdfPage(pPage)
                pGfx.Add(gfx)

                Dim pHeading As String = Comp.HeatDesc(S, H, Comp.OssNumHeats(S), True, False, True, False)
                If Comp.isSession(S) Then pHeading = Comp.SessionDesc(S, False, False) & ", " & pHeading
                gfx.DrawString(ValPrtTxt(pHeading), pHeadFont, XBrushes.Black, spPaperMargin, pMinTop + 5, XStringFormats.TopLeft)

                ' Columns: the unit, two halves (result, sum) a race, then PP when used, Total, CF and
                ' GT when the part has them, and Pos.
                Dim pCols As New List(Of String)
                If Comp.OssUsePP(S, H) Then pCols.Add("PP")
                pCols.Add("Total")
                If Comp.hasCF(S) Then pCols.Add("CF")
                If Comp.hasGT(S) Then pCols.Add("GT")
                pCols.Add("Pos")
                Dim pNumRaces As Integer = Comp.OsxNumRaces(S, H)
                Dim pNumLines As Integer = Comp.OssNumLines(S, H)
                Dim pColW As Double = (pWidth - 2 * spPaperMargin - pNameW) / (pNumRaces + pCols.Count)
                Dim pTop As Double = pMinTop + 30
                Dim pRowH As Double = Math.Min(40, (pMinBot - pTop - pHeadH) / Math.Max(1, pNumLines))
                Dim pX As Double = spPaperMargin + pNameW

                gfx.DrawRectangle(XPens.Black, spPaperMargin, pTop, pNameW, pHeadH)
                gfx.DrawString(Comp.DisplayTypeSingel(), pNameFont, XBrushes.Black, spPaperMargin + 4, pTop + pHeadH - 4, XStringFormats.BottomLeft)
                For C As Integer = 1 To pNumRaces + pCols.Count
                    Dim pCaption As String = If(C <= pNumRaces, ShortenedNamePDF(Comp.OsxRaces(S, H, C), pRaceFont, pHeadH - 6), pCols(C - pNumRaces - 1))
                    gfx.DrawRectangle(XPens.Black, pX, pTop, pColW, pHeadH)
                    ' Race names are written upwards from the foot of the heading cell.
                    Dim pAt As New XPoint(pX + pColW / 2 - 5, pTop + pHeadH - 3)
                    Dim pState As XGraphicsState = gfx.Save()
                    gfx.RotateAtTransform(-90, pAt)
                    gfx.DrawString(ValPrtTxt(pCaption), pRaceFont, XBrushes.Black, pAt, XStringFormats.TopLeft)
                    gfx.Restore(pState)
                    pX += pColW
                Next

                For L As Integer = 1 To pNumLines
                    Dim pY As Double = pTop + pHeadH + (L - 1) * pRowH
                    Dim pNameX As Double = spPaperMargin + 4
                    gfx.DrawRectangle(XPens.Black, spPaperMargin, pY, pNameW, pRowH)
                    If Comp.UseNationalFlags Then
                        ' A flag that has no image file stays a blank space before the name.
                        DrawImageInBox(gfx, spNationalFlagsFolder & Replace(Comp.Nationality(Comp.OssDraw(S, H, L), 1), " ", "_") & ".png",
                                       pNameX, pY + 3, pFlagW, pFlagH)
                        pNameX += pFlagW + 6
                    End If
                    gfx.DrawString(ShortenedNamePDF(Comp.OssUnitName(S, H, L), pNameFont, CInt(spPaperMargin + pNameW - pNameX - 2)), pNameFont, XBrushes.Black, pNameX, pY + 2, XStringFormats.TopLeft)
                    gfx.DrawString(ShortenedNamePDF(Comp.OssRidingColor(S, H, L), pSmallFont, pNameW - 8), pSmallFont, XBrushes.Gray, spPaperMargin + 4, pY + pRowH - 2, XStringFormats.BottomLeft)
                    pX = spPaperMargin + pNameW
                    For C As Integer = 1 To pNumRaces + pCols.Count
                        gfx.DrawRectangle(XPens.Black, pX, pY, pColW, pRowH)
                        If C <= pNumRaces Then
                            gfx.DrawLine(XPens.LightGray, pX + pColW / 2, pY, pX + pColW / 2, pY + pRowH)
                            If pResults Then
                                gfx.DrawString(ValPrtTxt(Comp.OssRRE(S, H, C, L)), pRaceFont, XBrushes.Red, pX + pColW / 4, pY + pRowH / 2, XStringFormats.Center)
                                gfx.DrawString(ValPrtTxt(Comp.OssRRS(S, H, C, L)), pRaceFont, XBrushes.Blue, pX + pColW * 3 / 4, pY + pRowH / 2, XStringFormats.Center)
                            End If
                        ElseIf pResults Then
                            Dim pValue As String = ""
                            Select Case pCols(C - pNumRaces - 1)
                                Case "PP" : pValue = Comp.OssPP(S, H, L)
                                Case "Total" : pValue = Comp.OssTotal(S, H, L)
                                Case "CF" : pValue = Comp.OssCF(S, H, L)
                                Case "GT" : pValue = Comp.OssGT(S, H, L)
                                Case "Pos" : pValue = Comp.OssPos(S, H, L)
                            End Select
                            gfx.DrawString(ValPrtTxt(pValue), pNameFont, XBrushes.Blue, pX + pColW / 2, pY + pRowH / 2, XStringFormats.Center)
                        End If
                        pX += pColW
                    Next
                Next
            Next
        Next

        If pGfx.Count = 0 Then
            MsgBox("There are no heats to print for " & printType & ".")
            Exit Sub
        End If
        For pPageNum As Integer = 1 To pGfx.Count
            WritePaperHeader5(pGfx(pPageNum - 1), pTitle, True, True)
            WritePaperFooter2(pGfx(pPageNum - 1), pPageNum, pGfx.Count, pWidth, pHeight)
        Next
        Try
            IO.Directory.CreateDirectory(spFullPrintFolderName)
            spFullPrintName = spFullPrintFolderName & pTitle & ".pdf"
            pDoc.Save(spFullPrintName)
            DumpLogosToFile(pTitle)
            MsgBox("The " & pTitle & " has been printed to " & spFullPrintName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Module
