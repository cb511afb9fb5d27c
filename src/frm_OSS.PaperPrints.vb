' Draws competition results onto PDF pages with PDFsharp and builds the text that is uploaded
' alongside a summary. PrintPoints1, PrintPoints2 and PrintSums each take one value from the
' loaded Comp record, turn it into display text and draw it centred in a cell whose corner and
' size the caller passes. The Individual End Results handler walks the final ranking unit by unit
' and rider by rider, adding pages as rows fill them, then stamps a header and footer on every
' page once the page count is known, and saves. The upload handler prints session results, then
' sends the competition info and CreateWebSummaryResultsV2's line-per-value text through
' FtpUpload.
Option Explicit On

Imports PDFsharp.Pdf
Imports PDFsharp.Drawing
Imports System.IO.File
Imports System.Math

Imports Microsoft.Office.Interop.Excel

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    'MUST BE CALLED ONLY AFTER A COMP/PERIOD RECORD HAS BEEN LOADED
    Private Sub PrintPoints1(ByVal gfx As XGraphics, ByVal FieldType As String, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal L As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal xLength As Integer, ByVal yHeight As Integer)
        Dim Xasbs As Integer
        Dim Yasbs As Integer
        Dim PointsText As String
        ' Assigning Nothing to a Double gives 0, so 0 is the value formatted when FieldType
        ' matches no case.
        Dim PointsValue As Double = Nothing
        Dim PointsColour As XSolidBrush = Nothing
        Dim PointsSize As Integer = Nothing
        Dim PointsFont As XFont
        Dim PointsFormat As XStringFormat

        ' The anchor is the cell centre, rounded by CInt to the nearest even integer on a .5 tie:
        ' X=100, xLength=50 gives 125; Y=10, yHeight=25 gives 22.5, which becomes 22.
        Xasbs = CInt(X + xLength / 2)
        Yasbs = CInt(Y + yHeight / 2)

        ' FieldType picks the Comp array, indexed by S, H, R and L. Race Result draws red and Race
        ' Sum blue. After the message box for an unknown type, drawing still goes ahead with
        ' PointsValue at 0 and no brush chosen.
        Select Case FieldType
            Case "Race Result"
                PointsValue = Text2Double(Comp.OssRRE(S, H, R, L))
                PointsSize = 12
                PointsColour = XBrushes.Red
            Case "Race Sum"
                PointsValue = Text2Double(Comp.OssRRS(S, H, R, L))
                PointsSize = 12
                PointsColour = XBrushes.Blue
            Case Else
                MsgBox("Invalid input value for PrintPoints: " & FieldType)
        End Select
        PointsText = ValPrtTxt(PointsValue)
        PointsFont = New XFont(spPaperFontName, PointsSize, XFontStyleEx.Bold)
        PointsFormat = XStringFormats.Center

        ' XStringFormats.Center puts the middle of the text on the anchor point, so the caller
        ' only needs to give the cell bounds.
        gfx.DrawString(PointsText, PointsFont, PointsColour, Xasbs, Yasbs, PointsFormat)
    End Sub

    'MUST BE CALLED ONLY AFTER A COMP/PERIOD RECORD HAS BEEN LOADED
    Private Sub PrintPoints2(ByVal gfx As XGraphics, ByVal FieldType As String, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal L As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal xLength As Integer, ByVal yHeight As Integer)
        Dim Xasbs As Integer
        Dim Yasbs As Integer
        Dim PointsText As String
        Dim PointsValue As Double = Nothing
        Dim PointsColour As XSolidBrush = Nothing
        Dim PointsSize As Integer = Nothing
        Dim PointsFont As XFont
        Dim PointsFormat As XStringFormat

        'SPLIT BY 1/3 of the way across
        Select Case FieldType
            Case "Race Result"
                ' Both values share one cell side by side, the result centred at 30% of the width
                ' and the sum at 70%: X=100, xLength=60 gives 118 and 142. Both stay vertically
                ' centred.
                Xasbs = CInt(X + xLength * 0.3)
                Yasbs = CInt(Y + yHeight * 0.5)
                PointsValue = Text2Double(Comp.OssRRE(S, H, R, L))
                PointsSize = 12
                PointsColour = XBrushes.Red
            Case "Race Sum"
                Xasbs = CInt(X + xLength * 0.7)
                Yasbs = CInt(Y + yHeight * 0.5)
                PointsValue = Text2Double(Comp.OssRRS(S, H, R, L))
                PointsSize = 12
                PointsColour = XBrushes.Blue
            Case Else
                MsgBox("Invalid input value for PrintPoints: " & FieldType)
        End Select
        PointsText = ValPrtTxt(PointsValue)
        PointsFont = New XFont(spPaperFontName, PointsSize, XFontStyleEx.Bold)
        PointsFormat = XStringFormats.Center

        gfx.DrawString(PointsText, PointsFont, PointsColour, Xasbs, Yasbs, PointsFormat)

    End Sub

    ''' <summary>
    ''' Draws one per-line figure indexed by S, H and L only, with no R. It uses a larger 16 pt font
    ''' than the race cells. Penalty Points is red and every other known type is blue. Position also
    ''' passes through Text2Double and ValPrtTxt, like the other totals.
    ''' </summary>
    Private Sub PrintSums(ByVal gfx As XGraphics, ByVal FieldType As String, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal L As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal xLength As Integer, ByVal yHeight As Integer)
        Dim Xasbs As Integer
        Dim Yasbs As Integer
        Dim PointsText As String
        Dim PointsValue As Double
        Dim PointsColour As XSolidBrush = Nothing
        Dim PointsSize As Integer = Nothing
        Dim PointsFont As XFont
        Dim PointsFormat As XStringFormat

        Xasbs = CInt(X + xLength / 2)
        Yasbs = CInt(Y + yHeight / 2)
        Select Case FieldType
            Case "Penalty Points"
                PointsValue = Text2Double(Comp.OssPP(S, H, L))
                PointsSize = 16
                PointsColour = XBrushes.Red
            Case "Totals"
                PointsValue = Text2Double(Comp.OssTotal(S, H, L))
                PointsSize = 16
                PointsColour = XBrushes.Blue
            Case "Carried Forward"
                PointsValue = Text2Double(Comp.OssCF(S, H, L))
                PointsSize = 16
                PointsColour = XBrushes.Blue
            Case "Grand Totals"
                PointsValue = Text2Double(Comp.OssGT(S, H, L))
                PointsSize = 16
                PointsColour = XBrushes.Blue
            Case "Position"
                PointsValue = Text2Double(Comp.OssPos(S, H, L))
                PointsSize = 16
                PointsColour = XBrushes.Blue
            Case Else
                MsgBox("Invalid input value for PrintPoints: " & FieldType)
        End Select
        PointsText = ValPrtTxt(PointsValue)
        PointsFont = New XFont(spPaperFontName, PointsSize, XFontStyleEx.Bold)
        PointsFormat = XStringFormats.Center

        gfx.DrawString(PointsText, PointsFont, PointsColour, Xasbs, Yasbs, PointsFormat)

    End Sub

    ''' <summary>
    ''' Returns a text brush that stays readable on the given background colour. Matching on ToArgb
    ''' compares the packed ARGB value, so a colour built from the same components matches the named
    ''' colour.
    ''' </summary>
    Private Function ShortCodeColor(ByVal tmpColor As System.Drawing.Color) As XBrush

        Select Case tmpColor.ToArgb
            Case Color.Red.ToArgb
                Return XBrushes.White
            Case Color.Green.ToArgb
                Return XBrushes.White
            Case Color.Yellow.ToArgb
                Return XBrushes.Black
            Case Color.Blue.ToArgb
                Return XBrushes.White
            Case Color.White.ToArgb
                Return XBrushes.Black
            Case Color.Purple.ToArgb
                Return XBrushes.White
            Case Color.Red.ToArgb
                Return XBrushes.White
            Case Color.Orange.ToArgb
                Return XBrushes.Black
            Case Else
                ' Colours not listed fall back to HSL brightness: Gray (128,128,128) is about
                ' 0.502 and gets black text, while Navy (0,0,128) is about 0.251 and gets white
                ' text.
                If tmpColor.GetBrightness > 0.4 Then Return XBrushes.Black Else Return XBrushes.White
        End Select

    End Function

    ''' <summary>
    ''' Builds the text naming the heat that feeds heat thisH of session thisS. jumpsH is a heat
    ''' offset held as a string. "0" names the same heat, worded by the kind of stage. An empty
    ''' string means a custom setup. Any other value must convert with CInt, or an
    ''' InvalidCastException is thrown.
    ''' </summary>
    Private Function CalculateSuportingHeat(ByVal thisS As Integer, ByVal thisH As Integer, ByVal jumpsH As String, ByVal NumHeats As Integer) As String
        Dim iH As Integer
        Dim h As Integer

        iH = thisH

        ' If "0" matches none of the three stage kinds, execution falls through. The loop then
        ' runs from thisH to thisH-1, so it does not run, and iH stays at thisH.
        If jumpsH = "0" Then
            If Comp.isSession(thisS) Then Return "From this Heat"
            If Comp.isSemiFinal(thisS) Then Return "From this Semi-Final"
            If Comp.isFinal(thisS) Then Return "From this Final"
        End If

        If jumpsH = "" Then
            Return "Custom setup, see detailed list"
        End If

        ' Steps forward jumpsH heats, wrapping from NumHeats back to 1. For example, thisH=3,
        ' jumpsH="2" and NumHeats=4 step to 4 and then to 1, so the text describes heat 1.
        For h = thisH To thisH + CInt(jumpsH) - 1
            If iH < NumHeats Then
                iH = iH + 1
            Else
                iH = 1
            End If
        Next

        Return "From " & Comp.HeatDesc(thisS, iH, NumHeats, True, False, False, False)

    End Function

    Private Sub btn_PrintIndividualEndResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintIndividualEndResults.Click
        Dim pageBottom As Integer
        Dim pageTop As Integer
        Dim newPageRider As Boolean
        Dim tmpsFLetter As String
        Dim xlprintFontA, xlprintFontB, xlprintFontC, xlprintFontD As XFont
        Dim xStart As Integer
        Dim xRider As Integer
        Dim xPony As Integer
        Dim xTotal As Integer
        Dim xFarRight As Integer
        Dim pdfGfx() As XGraphics = Nothing
        Dim perheadingHT As Integer, subheadHT As Integer
        Dim headingSize As Integer, subheadingSize As Integer
        Dim sFLetter As String
        Dim lineItemCnt As Integer
        Dim A4maxHeight As Integer
        Dim pdfPage As PdfPage
        Dim printPage As Integer
        Dim maxWidth As Integer, maxHeight As Integer
        Dim pdfDocument As PdfDocument
        Dim xPonyDetails As Integer
        Dim xPonyName As Integer
        Dim riderCnt As Integer
        Dim firstRiderNo As Integer
        Dim L As Integer
        Dim SummaryHeader As String = "Individual End Results"

        printPage = 0

        ' These x positions, in PDF points, place the five columns of the header block. The rider
        ' rows below use their own set.
        xStart = spPaperMargin
        xRider = 150
        xPony = 270
        xTotal = 360
        xFarRight = 480

        Dim xPoints As Integer
        Dim xClub As Integer
        Dim xRiderDetails As Integer
        Dim xRiderNo As Integer = spPaperMargin
        xRiderDetails = 60
        xPonyName = 350
        xPoints = 500
        ' The club line sits 10 points in from the rider details, under them.
        xClub = xRiderDetails + 10
        xPonyDetails = 200 'x start position for the pony details

        pdfDocument = New PdfDocument

        xlprintFontA = New XFont(spPaperFontName, 14, XFontStyleEx.Bold)
        xlprintFontB = New XFont(spPaperFontName, 12, XFontStyleEx.Bold)
        xlprintFontC = New XFont(spPaperFontName, 12, XFontStyleEx.Regular)
        xlprintFontD = New XFont(spPaperFontName, 10, XFontStyleEx.Regular)
        Dim tmpLineHeight As Integer = 4
        ' Starting true makes the first rider open page 1.
        newPageRider = True
        Dim GridLineHeight As Integer, w As Integer
        Dim thisUnit As String = Nothing

        ' riderCnt counts every rider printed. L is the current line index, and lineItemCnt counts
        ' units already placed on line L.
        firstRiderNo = 0
        riderCnt = 1
        tmpsFLetter = "A"
        lineItemCnt = 1
        L = 1

        Dim thisRow As Integer
        Dim riderDetails, ponyDetails As String
        Dim J As Integer

        ' Rows follow the result order of the last session, Comp.TotNumSessions. SesPreResUnitID
        ' maps each row to the unit whose riders are listed.
        For thisRow = 1 To Comp.OssNumTPI(Comp.TotNumSessions)
            thisUnit = SesPreResUnitID(Comp.TotNumSessions, thisRow)
            ' Captured once per unit, so every rider of a unit shows the same number. With two
            ' riders per unit, both riders of the first unit print "1)" and both of the second
            ' print "3)".
            firstRiderNo = riderCnt
            sFLetter = FinalLetter2(True, L)

            For J = 1 To Comp.NumRidersInUnit
                'Print Page header
                If newPageRider Then
                    newPageRider = False
                    pdfPage = pdfDocument.AddPage
                    DefinePaper2(pdfPage, "Portrait", maxWidth, maxHeight, pageTop, pageBottom)
                    ' The running y position restarts from pageTop as it stands after DefinePaper2
                    ' for the new page.
                    A4maxHeight = pageTop
                    printPage += 1
                    ' ReDim Preserve grows the array to index printPage while keeping the graphics
                    ' of earlier pages. Pages are 1-based, with index 0 unused. The header and
                    ' footer loop after the main loop draws on all of them.
                    ReDim Preserve pdfGfx(printPage)
                    pdfGfx(printPage) = XGraphics.FromPdfPage(pdfPage)

                    A4maxHeight += 10
                    ' Text heights are measured once, on the first page, and reused for all later
                    ' pages.
                    If printPage = 1 Then
                        perheadingHT = CInt(pdfGfx(1).MeasureString("QWERTY", xlprintFontA).Height)
                        subheadHT = CInt(pdfGfx(1).MeasureString("QWERTY", xlprintFontC).Height)
                        headingSize = CInt(pdfGfx(1).MeasureString("QWERTY", xlprintFontB).Height)
                        subheadingSize = CInt(pdfGfx(1).MeasureString("QWERTY", xlprintFontD).Height)
                        ' GridLineHeight is the height of one rider block: the bold line, the
                        ' small detail line and the gap. The page-break test relies on it.
                        GridLineHeight = headingSize + subheadingSize + tmpLineHeight
                    End If

                    ' The page header is two rows, labels in bold 14 pt and then the matching
                    ' competition values in regular 12 pt, in the same columns.
                    pdfGfx(printPage).DrawString(ValPrtTxt("Host"), xlprintFontA, XBrushes.Black, xStart, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt("Branch"), xlprintFontA, XBrushes.Black, xRider, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt("Type"), xlprintFontA, XBrushes.Black, xPony, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt("Event"), xlprintFontA, XBrushes.Black, xTotal, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt("Class"), xlprintFontA, XBrushes.Black, xFarRight, A4maxHeight, XStringFormats.TopLeft)

                    A4maxHeight = A4maxHeight + perheadingHT

                    pdfGfx(printPage).DrawString(ValPrtTxt(Comp.HostName), xlprintFontC, XBrushes.Black, xStart, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt("Mounted Games"), xlprintFontC, XBrushes.Black, xRider, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt(Comp.DisplayTypeAsText(False)), xlprintFontC, XBrushes.Black, xPony, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt(Comp.EventLevel), xlprintFontC, XBrushes.Black, xTotal, A4maxHeight, XStringFormats.TopLeft)
                    pdfGfx(printPage).DrawString(ValPrtTxt(Comp.ClassLevel), xlprintFontC, XBrushes.Black, xFarRight, A4maxHeight, XStringFormats.TopLeft)

                    A4maxHeight = A4maxHeight + subheadHT + 15

                End If
                '--rider details------------
                pdfGfx(printPage).DrawString(ValPrtTxt(CStr(firstRiderNo) & ")"), xlprintFontB, XBrushes.Black, xRiderNo, A4maxHeight, XStringFormats.TopCenter)

                riderDetails = Comp.RiderName(thisUnit, J)
                ' The start number is added in parentheses and the licence after a slash, each
                ' only when non-empty. For example, start number "12" turns "A Rider" into "A
                ' Rider (12)".
                If Not String.IsNullOrEmpty(Comp.RiderStartNumber(thisUnit, J)) Then riderDetails &= " (" & Comp.RiderStartNumber(thisUnit, J) & ")"
                If Not String.IsNullOrEmpty(Comp.RiderLicence(thisUnit, J)) Then riderDetails &= " / " & Comp.RiderLicence(thisUnit, J)
                pdfGfx(printPage).DrawString(ValPrtTxt(riderDetails), xlprintFontB, XBrushes.Black, xRiderDetails, A4maxHeight, XStringFormats.TopLeft) 'Rider
                pdfGfx(printPage).DrawString(ValPrtTxt(Comp.PonyName(thisUnit, J)), xlprintFontB, XBrushes.Black, xPonyName, A4maxHeight, XStringFormats.TopLeft) 'Pony
                ' Shows the line letter with the points held for this row, SesPreResPoints, on the
                ' rider's bold line.
                pdfGfx(printPage).DrawString(ValPrtTxt(sFLetter & ", " & CStr(SesPreResPoints(Comp.TotNumSessions, thisRow)) & " points"), xlprintFontB, XBrushes.Black, xPoints, A4maxHeight, XStringFormats.TopLeft)
                A4maxHeight = A4maxHeight + headingSize

                pdfGfx(printPage).DrawString(ValPrtTxt(Comp.RiderClub(thisUnit, J)), xlprintFontD, XBrushes.Black, xClub, A4maxHeight, XStringFormats.TopLeft) 'Club

                ponyDetails = Comp.PonySex(thisUnit, J) & " / " & Comp.PonyLicence(thisUnit, J) & " / " & Comp.PonyAge(thisUnit, J) & " / " & Comp.PonyOwner(thisUnit, J)
                pdfGfx(printPage).DrawString(ValPrtTxt(ponyDetails), xlprintFontD, XBrushes.Black, xPonyDetails, A4maxHeight, XStringFormats.TopLeft)

                A4maxHeight = A4maxHeight + subheadingSize + tmpLineHeight

                ' The fit test runs after a block is drawn, so the current rider always finishes
                ' on this page. The test asks whether another full block would pass pageBottom,
                ' and if so the next rider starts a new page.
                If A4maxHeight + GridLineHeight > pageBottom Then newPageRider = True

                riderCnt += 1

            Next J

            lineItemCnt = lineItemCnt + 1

            If lineItemCnt > Comp.OssNumLines(Comp.TotNumSessions, L) Then
                lineItemCnt = 1
                L = L + 1
                sFLetter = FinalLetter2(True, L)
            End If

        Next thisRow

        ' The page total is known only now, so headers and footers are drawn afterwards, letting
        ' each footer show its page number against w.
        w = printPage

        'add the page header and footer information
        For printPage = 1 To w
            WritePaperHeader5(pdfGfx(printPage), SummaryHeader, True, True)
            WritePaperFooter2(pdfGfx(printPage), printPage, w, maxWidth, maxHeight)
        Next

        Try
            ' CreateDirectory does nothing if the folder exists. No separator is added before the
            ' file name, so spFullPrintFolderName must already end with one. Any failure here is
            ' shown as a message box, not thrown.
            System.IO.Directory.CreateDirectory(spFullPrintFolderName)
            spFullPrintName = spFullPrintFolderName & SummaryHeader & ".pdf"
            pdfDocument.Save(spFullPrintName)
            DumpLogosToFile(SummaryHeader)
            MsgBox("The " & SummaryHeader & " has been printed to " & spFullPrintName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    Private Sub btn_Upload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Upload.Click
        '02 APR 2012 - this function is within the Summary Results

        '27 Mar 2012 - add code to force this button to print a SummaryResult
        'which will be uploaded to support rider searches
        'generate non-pdf print SS
        'no paper or orientation
        'all events
        'all heats

        If Comp.NumSemiFinals > 0 Then
        End If
        ' The summary results are printed for all events before the upload data is built.
        PrintSessionResultsUserInput(True, "All")


        Dim WebCompFileBytes As Byte()
        Dim uploadFileBytes As Byte()
        Dim uploadFileName As String
        Dim uploadLocation As String

        ' Both payloads are converted to byte arrays, the competition info and the summary text,
        ' and sent together in one FtpUpload call with the fixed file name and location below.
        WebCompFileBytes = String2ByteArray(CreateWebCompInfo(1))

        uploadFileBytes = String2ByteArray(CreateWebSummaryResultsV2)

        uploadFileName = "Summary Results.pdf"
        uploadLocation = "SumRes"

        FtpUpload(True, 1, GP_Country, Comp.ID, WebCompFileBytes, uploadFileBytes, uploadFileName, uploadLocation)

    End Sub

    ''' <summary>
    ''' Builds one value per line. A reader has to consume the lines in exactly this order, because
    ''' later counts depend on earlier ones: the closed flags decide whether unit rows follow, and
    ''' hasCF decides whether CF and GT lines follow each total. Booleans are concatenated as "True"
    ''' or "False".
    ''' </summary>
    Private Function CreateWebSummaryResultsV2() As String
        Dim H As Integer, L As Integer, S As Integer
        Dim summaryText As String = ""
        Dim thisRow As Integer

        summaryText = sp_thisGP_VersionReleaseFix & vbCrLf

        summaryText = summaryText & vbCrLf

        summaryText = summaryText & Comp.NumSessions & vbCrLf
        summaryText = summaryText & Comp.NumSemiFinals & vbCrLf
        summaryText = summaryText & Comp.NumFinals & vbCrLf

        If Comp.NumFinals > 0 Then
            ' Only the first final's heat count is written. Without finals a 0 is written, so this
            ' header line is always present.
            summaryText = summaryText & Comp.OssNumHeats(Comp.FirstFinal) & vbCrLf
        Else
            summaryText = summaryText & (0) & vbCrLf
        End If


        ' Sessions and semi-finals share indices 1 to NumSessions+NumSemiFinals, and finals follow
        ' directly after. Every loop below uses this split.
        For S = 1 To Comp.NumSessions + Comp.NumSemiFinals
            summaryText = summaryText & Comp.OssNumTPI(S) & vbCrLf
        Next

        If Comp.NumFinals > 0 Then
            ' Line counts per heat are sent only for the first final, matching the heat count
            ' written above.
            For H = 1 To Comp.OssNumHeats(Comp.FirstFinal)
                summaryText = summaryText & Comp.OssNumLines(Comp.FirstFinal, H) & vbCrLf
            Next
        End If

        'Carried Forward
        For S = 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            summaryText = summaryText & Comp.hasCF(S) & vbCrLf
        Next

        'session description
        For S = 1 To Comp.NumSessions + Comp.NumSemiFinals
            summaryText = summaryText & Comp.SessionDesc(S, False, True) & vbCrLf
        Next

        'heat desc
        For S = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For H = 1 To Comp.OssNumHeats(S)
                summaryText = summaryText & Comp.HeatDesc(S, H, Comp.OssNumHeats(S), True, False, True, False) & vbCrLf
            Next
        Next

        'column headings
        If Comp.Type = "Ind" Then summaryText = summaryText & ("Riders") & vbCrLf
        If Comp.Type = "Pair" Then summaryText = summaryText & ("Pairs") & vbCrLf
        If Comp.Type = "Team" Then summaryText = summaryText & ("Teams") & vbCrLf
        summaryText = summaryText & "Points" & vbCrLf
        summaryText = summaryText & "P" & vbCrLf
        summaryText = summaryText & "CF" & vbCrLf
        summaryText = summaryText & "GT" & vbCrLf

        'closed?
        For S = 1 To Comp.NumSessions + Comp.NumSemiFinals
            summaryText = summaryText & Comp.SessionClosed(S) & vbCrLf
        Next
        'closed?
        For S = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For H = 1 To Comp.OssNumHeats(S)
                ' Both Closed and ClosedSorted count as closed.
                If Comp.OssHS(S, H) = HeatStatus.Closed Or Comp.OssHS(S, H) = HeatStatus.ClosedSorted Then
                    summaryText = summaryText & "True" & vbCrLf
                Else
                    summaryText = summaryText & "False" & vbCrLf
                End If
            Next
        Next

        'Riders & Session Carried Forward & Grand Total
        For S = 1 To Comp.NumSessions + Comp.NumSemiFinals
            ' Unit rows appear only for closed sessions. For example, with a closed session of 3
            ' units and hasCF set, 12 lines are written (name, total, CF, GT per unit), while an
            ' open session adds none.
            If Comp.SessionClosed(S) Then
                For thisRow = 1 To Comp.OssNumTPI(S)
                    summaryText = summaryText & Comp.UnitName(SesPreResUnitID(S, thisRow)) & vbCrLf
                    ' Session rows are looked up by unit ID and session, while the final rows
                    ' below are looked up by session, heat and line.
                    summaryText = summaryText & Comp.OssTotal(SesPreResUnitID(S, thisRow), S) & vbCrLf
                    If Comp.hasCF(S) Then
                        summaryText = summaryText & Comp.OssCF(SesPreResUnitID(S, thisRow), S) & vbCrLf
                        summaryText = summaryText & Comp.OssGT(SesPreResUnitID(S, thisRow), S) & vbCrLf
                    End If
                Next
            End If
        Next

        'closed?
        For S = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For H = 1 To Comp.OssNumHeats(S)
                If Comp.OssHS(S, H) = HeatStatus.Closed Or Comp.OssHS(S, H) = HeatStatus.ClosedSorted Then
                    'then I need to find all results rows for this session/heat
                    For L = 1 To Comp.OssNumLines(S, H)
                        summaryText = summaryText & Comp.OssUnitName(S, H, L) & vbCrLf
                        summaryText = summaryText & Comp.OssTotal(S, H, L) & vbCrLf
                        If Comp.hasCF(S) Then
                            summaryText = summaryText & Comp.OssCF(S, H, L) & vbCrLf
                            summaryText = summaryText & Comp.OssGT(S, H, L) & vbCrLf
                        End If
                    Next
                End If
            Next
        Next

        Return summaryText

    End Function

    Private Function CreateWebSummaryResults_OLD_v1() As String

    End Function

    Private Sub UploadLiveStream1()
        ' The method returns silently when only totals are kept or live streaming is off. A
        ' missing country stops it with instructions for the user.
        If Comp.TotalsOnly Then Exit Sub
        If Comp.AssistLiveStream = False Then Exit Sub
        If GP_Country = "" Then
            MsgBox("Area/Country is not set. Please close this competition and choose 'File - Start-up Parameters' from the main menu. Then update the Country field in the 'GamesPro Info Center' box.")
            Exit Sub
        End If
        '07 AUG 2017 - Introduce the background worker to upload the website files in the background

        Try
            ' RunWorkerAsync throws InvalidOperationException while the worker is still busy. The
            ' catch absorbs it, so a call made during an upload in progress starts nothing.
            bgw_UploadLiveStream1.RunWorkerAsync()
        Catch ex As Exception
            Dim tmpTest = tpAutoTest
        End Try


    End Sub

End Class
