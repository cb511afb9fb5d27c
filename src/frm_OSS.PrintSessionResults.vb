' Builds a PDF of session results with PdfSharp, either for one session or for every session
' created so far, with one or more portrait pages per session. For each session the outer loop
' walks the ranked entries in order. It opens a new page whenever normalP is set and draws the
' column headings there. It then draws the rank, flags, names and the total, carried-forward and
' grand-total figures, and after each entry it decides spacing and page breaks from heat sizes.
' Every page's XGraphics is kept in garray(session, page), so that a second pass can add headers
' and footers once the page count across all sessions is known. The document is then saved under
' the heading name in the print folder.
Imports ZalvaRel.M14
Imports ZalvaRel.M4
Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp.Drawing.Layout
Partial Public Class frm_OSS
    Inherits Form

#Region "PrintEventResults 3(5) 6a1 Pdf 41/31"


#Region "PrintSessionResults4 - 20 Moving Nat Flag 40/33"
    ''' <summary>
    ''' UserMsg only controls the confirmation box after a single-session print. PrintInfo is "All"
    ''' or a session number from "1" to "6". useSeparateLines prints each entry as two rider lines
    ''' instead of one unit line. useNationalFlags puts flag images before the names.
    ''' </summary>
    Private Sub PrintSessionResults4(ByVal UserMsg As Boolean, ByVal PrintInfo As String, ByVal useSeparateLines As Boolean, ByVal useNationalFlags As Boolean)

        Dim FromS As Integer
        Dim ToS As Integer
        Dim fnameTexte As String
        Dim firstPage As Integer = 1
        Dim s1(6) As String

        ' "All" spans sessions 1 to Comp.SesPreResCreated, and a digit picks just that session;
        ' fnameTexte later chooses between a summary heading and the session's own title.
        Select Case PrintInfo
            Case "All"
                FromS = 1
                ToS = Comp.SesPreResCreated
                fnameTexte = "All"
            Case "1", "2", "3", "4", "5", "6"
                FromS = CInt(PrintInfo)
                ToS = FromS
                fnameTexte = "One"
            Case Else
                MsgBox("Invalid input in SS - PrintSessionResults - 1")
        End Select

        ' spaces(MO) counts the pages created for session MO; with bounds 0 to 6, sessions 1 to 6
        ' each get a slot, and the counts are summed afterwards for the footers.
        Dim spaces As Integer() = New Integer(6) {}

        Dim SingleReport = True

        ' Layout values are in points. TopMarg2 = 20 + 20 = 40 is the drop below the headings, and
        ' IncLine = 14 + 5 = 19 is the step from one text line to the next.
        Dim TopMarg = 20
        Dim FontSizeHead1 As Integer = 20
        Dim TopMarg2 = FontSizeHead1 + TopMarg
        Dim FontSizeHead2 As Integer = 36
        Dim FontSizeHead3 As Integer = 48
        Dim FontSizeHead4 As Integer = 72
        Dim FontSizeText1 As Integer = 14
        Dim FontSizeText2 As Integer = 20
        Dim FontSizeTiming As Integer = 18
        Dim LineSep As Integer = 5
        Dim IncLine = FontSizeText1 + LineSep
        Dim FinalPosShift = 15
        Dim addzeros As Boolean = True
        '---------------------------------------------------------------------------------End GamesPro - Start new routine

        Dim Doc = New PdfDocument
        Dim pen2 = New XPen(XColor.FromArgb(0, 0, 0))
        pen2.Width = 2

        Dim fonttextstd As XFont

        Dim fonttext1head As XFont
        Dim fonttext2head As XFont
        Dim fonttext3head As XFont
        Dim fonttext4head As XFont

        Dim fonttextstd42 As XFont

        Dim fonttextX As XFont
        Dim fonttextY As XFont

        Dim GuLO As Integer

        Dim ImageX As XImage

        Dim prtx As Integer
        Dim pageNum As Integer
        Dim page As PdfPage
        Dim PageSizeLnumV As Integer
        Dim pagewid As Integer
        Dim pagehgt As Integer
        Dim minTop As Integer
        Dim minBot As Integer
        Dim index As Integer
        Dim GoldzL As Integer
        Dim GoldzR As Integer
        Dim NameposX2 As Integer

        Dim prL As Integer
        Dim prR As Integer

        Dim heatNum As Integer
        Dim xcountmax As Integer
        Dim xcount As Integer
        Dim linecount As Integer

        Dim normalP As Boolean
        Dim normalC As Integer
        Dim normcountmax As Integer

        Dim Head As String

        Dim totally As String
        Dim headCF1 As String
        Dim headCF2 As String
        Dim headGT1 As String
        Dim headGT2 As String

        Dim typeX As String
        Dim YPos As Integer
        Dim tf As XTextFormatter
        Dim myFont As XFont

        Dim Hypot1 As Double
        Dim Hypot2 As Double
        Dim Hypot3 As Double
        Dim OT As Double
        Dim CF As Double
        Dim OA As Double

        Dim DoubleFlag As Boolean
        Dim Cextra As String
        Dim Zextra As Integer
        Dim flagFileName As String
        Dim defname As String
        Dim riderFlagName As String
        '---------------------------------------------------------------------------------GamesPro Start new routine

#Region "Define Column Starting Points"

        Dim FlagX As Integer                    'start of flag photo
        Dim FlagWidthX As Integer               'width of flag photo
        Dim FlagHeightX As Integer

#End Region

#Region "Define fonts"

        fonttext1head = New XFont(spPaperFontName, FontSizeHead1, XFontStyleEx.BoldItalic)
        fonttext2head = New XFont(spPaperFontName, FontSizeHead2, XFontStyleEx.BoldItalic)
        fonttext3head = New XFont(spPaperFontName, FontSizeHead3, XFontStyleEx.BoldItalic)
        fonttext4head = New XFont(spPaperFontName, FontSizeHead4, XFontStyleEx.BoldItalic)

        fonttextY = New XFont(spPaperFontName, FontSizeText1, XFontStyleEx.BoldItalic)
        fonttextstd = New XFont(spPaperFontName, FontSizeText2, XFontStyleEx.BoldItalic)

        fonttextX = New XFont(spPaperFontName, FontSizeTiming, XFontStyleEx.BoldItalic)

#End Region

        ' Graphics per session and page; ReDim Preserve can only grow the last dimension, which is
        ' why pages form the second index and sessions the first.
        Dim garray(6, 1) As XGraphics

        ' A throwaway page, not saved here, lets DefinePaper2 supply page width, height and top
        ' and bottom limits before any real page exists, since the column positions depend on
        ' them.
        Dim tmpDoc = New PdfDocument
        Dim tmpPage = tmpDoc.AddPage()
        Dim tmpGfx = XGraphics.FromPdfPage(tmpPage)

#Region "Define pens"

        ' Rectangles drawn with this transparent, zero-width pen leave no mark; they only define
        ' the boxes that the text formatter aligns text inside.
        Dim penforline = New XPen(XColors.Transparent)
        penforline.Width = 0

        fonttextstd42 = New XFont(spPaperFontName, spPaperFontSizeDocType, XFontStyleEx.BoldItalic)

        Dim spCB = New XPen(XColor.FromArgb(0, 0, 0))    'box around flag image
        pen2.Width = 1
        Dim spCD = New XPen(XColor.FromArgb(0, 0, 0))
        spCD.Width = 1

#End Region

        ' Chooses the heading of the name column; any other competition type leaves typeX unset.
        Select Case Comp.Type
            Case "Team"
                typeX = "Team"
            Case "Pair"
                typeX = "Pair"
            Case "Ind"
                typeX = "Rider"
        End Select

        '-----------------------------------June 3c Code

        Dim myFonts(12) As XFont
        Dim PrintFinalLetter As String
        Dim PrintPosX As Integer
        Dim NameWidth As Integer
        Dim finish2 As Integer

        ' Fonts for the big heat letter in finals, indexed by the number of lines in the heat: 1
        ' to 3 lines use 48 pt, 4 to 8 use lines*16 (for example 5 lines gives 80 pt), and 9 to 12
        ' use 128 pt, so the letter roughly spans the heat's block.
        For index = 1 To 12

            If index <= 3 Then
                myFonts(index) = New XFont(spPaperFontName, 48, XFontStyleEx.BoldItalic)
            ElseIf index > 3 And index <= 8 Then
                myFonts(index) = New XFont(spPaperFontName, index * 16, XFontStyleEx.BoldItalic)
            ElseIf index > 8 Then
                myFonts(index) = New XFont(spPaperFontName, 128, XFontStyleEx.BoldItalic)
            End If

        Next index

        '------------------------------------------

        Dim MO As Integer
        Dim TPI As Integer

        Dim totY As Integer
        Dim TotY2 As Integer
        Dim SSS As Integer

        For MO = FromS To ToS

            ' For a final, prL is the current heat and prR the position within it; prR is
            ' increased before use, so the first entry gets position 1.
            If Comp.isFinal(MO) Then
                prL = 1
                prR = 0
            End If

            ' The temporary page is measured again for each session, so pagewid and the limits are
            ' current before the right-hand columns are placed.
            DefinePaper2(tmpPage, "Portrait", pagewid, pagehgt, minTop, minBot)    'Explicit paper definition for pdf version

            ' The rank box starts at prtx and is GuLO = 40 wide. The flag, when used, starts 10
            ' points after the box, and the name starts 10 points after the 20-point-wide flag.
            prtx = spPaperMargin - 20
            GuLO = 40

            If useNationalFlags = False Then
                NameposX2 = prtx + GuLO + 10
            ElseIf useNationalFlags = True Then            '20 Mod
                FlagX = prtx + GuLO + 10
                FlagWidthX = 20
                FlagHeightX = 12

                NameposX2 = FlagX + FlagWidthX + 10
            End If

            Dim ADDDOBT As Integer

            ' Columns are placed back from the right edge. Suppose pagewid - spPaperMargin were
            ' 550: with carried-forward or grand totals, Total sits at 330, CF at 400 and GT at
            ' 500; otherwise Total sits at 450.
            If Comp.hasCF(MO) Or Comp.hasGT(MO) Then

                ADDDOBT = pagewid - spPaperMargin - 220
                GoldzL = pagewid - spPaperMargin - 150
                GoldzR = pagewid - spPaperMargin - 50

            Else
                ADDDOBT = pagewid - spPaperMargin - 100
            End If
            '---------------------------------------------------------------------End GamesPro Start new routine

            PrintFinalLetter = ""

            totally = "Total"
            headCF1 = "Carried"
            headCF2 = "Forward"
            headGT1 = "Grand"
            headGT2 = "Total"


            ' On the last session of a double final, the headings read "2nd. Final" over the
            ' total, "1st. Final" over CF and "Grand Total" over GT. Total moves to -120 and CF to
            ' -190, so CF now sits left of Total and the order becomes first final, second final,
            ' grand total.
            If Comp.hasDoubleFinal() = True Then
                If Comp.isLastOverallSession(MO) = True Then

                    PrintFinalLetter = "2nd."

                    totally = "Final"
                    headCF1 = "1st."
                    headCF2 = "Final"

                    ADDDOBT = pagewid - spPaperMargin - 120
                    GoldzL = pagewid - spPaperMargin - 190


                End If
            End If

            ' normalC numbers this session's pages from 1; normcountmax keeps the largest page
            ' count seen in any session, which sets the width of garray.
            normalC = 0

            '-------------------------------start 3(5) Code

            If Comp.isSession(MO) = True Then
                ' s1(MO) is the title later passed to the page header of every page of this
                ' session.
                s1(MO) = "Results Session " & MO
            ElseIf Comp.isSemiFinal(MO) = True Then
                s1(MO) = "Results SemiFinals"
            ElseIf Comp.isFinal(MO) = True Then
                If Comp.hasDoubleFinal() = False Then
                    s1(MO) = "Results Finals"
                Else
                    If Comp.isFirstDblFinal(MO) = True Then
                        s1(MO) = "Results 1st. Finals"
                    Else
                        s1(MO) = "Results all Finals"
                    End If
                End If
            End If

            ' Head becomes the PDF file name: "Summary Results" for all sessions, otherwise the
            ' session's own title.
            Select Case fnameTexte
                Case "All"
                    Head = "Summary Results"
                Case "One"
                    s1(1) = s1(MO)
                    Head = s1(MO)
                Case Else
                    MsgBox("Invalid input in SS - PrintSessionResults - 2")
            End Select

            '---------------------------------------------------------------------End GamesPro Start new routine

            TPI = 0
            ' xcount counts entries within the current heat and heatNum is that heat. normalP =
            ' True means the next entry starts a new page. linecount is the rank that gets
            ' printed.
            xcount = 0
            heatNum = 1

            xcountmax = 26

            normalP = True
            linecount = 1

            ' Entries are taken in ranked order; SesPreResUnitID(MO, TPI) maps each position to
            ' the unit whose data is printed.
            For TPI = 1 To Comp.OssNumTPI(MO)

                xcount += 1

                ' New page: add it, size it, store its graphics for the later header and footer
                ' pass, and draw the two heading rows, placed 25 points apart.
                If normalP = True Then

                    page = Doc.AddPage()

                    'Explicit paper definition
                    DefinePaper2(page, "Portrait", pagewid, pagehgt, minTop, minBot)

                    PageSizeLnumV = minBot - minTop
                    normalC += 1
                    ' The page count of this session may exceed every earlier one, so the array is
                    ' widened before the new graphics is stored.
                    If normcountmax < normalC Then normcountmax = normalC
                    spaces(MO) = spaces(MO) + 1

                    ReDim Preserve garray(6, normcountmax)
                    garray(MO, normalC) = XGraphics.FromPdfPage(page)

                    tf = New XTextFormatter(garray(MO, normalC))

                    ' The first heading row sits 15 points below minTop. TotY2 records a spot just
                    ' below it, where the red preliminary notice is drawn after all entries are
                    ' placed.
                    YPos = minTop + FinalPosShift
                    TotY2 = YPos + 6

                    If Comp.hasGT(MO) Then garray(MO, normalC).DrawString(PrintFinalLetter, fonttext1head, XBrushes.Blue, ADDDOBT, YPos, XStringFormats.TopLeft)
                    If Comp.hasCF(MO) = True Then garray(MO, normalC).DrawString(headCF1, fonttext1head, XBrushes.Blue, GoldzL, YPos, XStringFormats.TopLeft)
                    If Comp.hasGT(MO) Then garray(MO, normalC).DrawString(headGT1, fonttext1head, XBrushes.Blue, GoldzR, YPos, XStringFormats.TopLeft)

                    YPos = YPos + 25

                    garray(MO, normalC).DrawString(ValPrtTxt(typeX), fonttext1head, XBrushes.Blue, NameposX2, YPos, XStringFormats.TopLeft)
                    garray(MO, normalC).DrawString(totally, fonttext1head, XBrushes.Blue, ADDDOBT, YPos, XStringFormats.TopLeft)

                    If Comp.hasCF(MO) = True Then garray(MO, normalC).DrawString(headCF2, fonttext1head, XBrushes.Blue, GoldzL, YPos, XStringFormats.TopLeft)
                    If Comp.hasGT(MO) Then garray(MO, normalC).DrawString(headGT2, fonttext1head, XBrushes.Blue, GoldzR, YPos, XStringFormats.TopLeft)

                    ' After the second heading row, YPos moves down by TopMarg2 (40) to the first
                    ' entry line.
                    YPos = YPos + TopMarg2

                    ' Half the page width, kept in finish2 when the page is opened.
                    finish2 = CInt(pagewid / 2)

                    normalP = False
                End If

                ' At the first entry of a final heat, the heat letter is drawn so that it ends 20
                ' points left of the total column, or of the CF column on the last double-final
                ' session. The letter is measured at lines*16 points, and its font is
                ' myFonts(lines).
                If Comp.isFinal(MO) = True AndAlso xcount = 1 Then

                    PrintPosX = ADDDOBT - 20 - PDFSharpTextWidth(FinalLetter(heatNum), spPaperFontName, Comp.OssNumLines(MO, heatNum) * 16, True, True)

                    If Comp.hasDoubleFinal() = True Then
                        If Comp.isLastOverallSession(MO) = True Then
                            PrintPosX = GoldzL - 20 - PDFSharpTextWidth(FinalLetter(heatNum), spPaperFontName, Comp.OssNumLines(MO, heatNum) * 16, True, True)  '-20 is added adj and related to font size
                        End If
                    End If

                    garray(MO, normalC).DrawString(FinalLetter(heatNum), myFonts(Comp.OssNumLines(MO, heatNum)), XBrushes.Blue, PrintPosX, YPos, XStringFormats.TopLeft)

                End If


                ' For the lower-final heat numbered B_FinalNum, a note is drawn slanted up across
                ' the heat's block. greatadj5 doubles the block height when each entry takes two
                ' lines. The anchor lies 40 points right of the names, on the block's last line
                ' (lines*IncLine*factor - IncLine below YPos).
                If Comp.isFinal(MO) = True AndAlso xcount = 1 Then   'line needed
                    Dim greatadj2 = 0
                    Dim greatadj5 = 0
                    If Comp.LowerFinals And heatNum = Comp.B_FinalNum Then
                        If useSeparateLines = False Then
                            greatadj2 = 40
                            greatadj5 = 1
                        ElseIf useSeparateLines = True Then
                            greatadj2 = 40
                            greatadj5 = 2
                        End If
                        Dim Aposition As New XPoint(NameposX2 + greatadj2, YPos + Comp.OssNumLines(MO, heatNum) * IncLine * greatadj5 - IncLine)
                        ' Bx is the note's drop: the block height less two lines.
                        Dim Bx As Integer = Comp.OssNumLines(MO, heatNum) * IncLine * greatadj5 - IncLine - IncLine
                        Dim Cx As Integer
                        Dim Dx As Integer
                        Cx = PDFSharpTextWidth("Derived from the Semi-Finals", "Arial", FontSizeTiming, True, True)
                        ' This is the angle in degrees for the slanted B-final note, with the text
                        ' width Cx as its run and Bx as its drop. Example: 4 lines, IncLine 19 and
                        ' one line per entry give Bx = 4*19 - 38 = 38. With Cx = 200 that is
                        ' asin(0.19), about 10.95 degrees, which CInt makes 11. A drop beyond the
                        ' width gives the steepest slant, 90 degrees.
                        Dx = CInt(Math.Asin(Math.Min(1, Bx / Cx)) / (Math.PI / 180))


                        ' Rotate around the anchor, draw, then rotate back by the same angle, so
                        ' that later drawing on this page is not slanted; the two transforms must
                        ' stay paired.
                        garray(MO, normalC).RotateAtTransform(-Dx, Aposition)
                        garray(MO, normalC).DrawString("Derived from the Semi-Finals", fonttextX, XBrushes.Blue, Aposition)
                        garray(MO, normalC).RotateAtTransform(Dx, Aposition)


                    End If

                End If


                ' In the compact layout the rank uses the 14 pt font at the line; with separate
                ' lines it uses the 20 pt font, 5 points lower.
                If useSeparateLines = False Then
                    totY = YPos
                    myFont = fonttextY
                ElseIf useSeparateLines = True Then
                    totY = YPos + 5
                    myFont = fonttextstd
                End If

                ' The right alignment applies to every tf.DrawString that follows, so ranks and
                ' the whole-number parts of totals end flush at the right edge of their boxes.
                tf.Alignment = XParagraphAlignment.Right

                ' The rank box is 40 wide and 15 high; the text formatter right-aligns the rank
                ' inside it.
                Dim rectx As New XRect(prtx, totY, GuLO, 15)
                garray(MO, normalC).DrawRectangle(penforline, rectx)

                ' In sessions and semifinals, tied entries share a rank. linecount jumps to TPI
                ' only when this entry's total is lower than the previous one's; equal totals keep
                ' the earlier rank. Totals 30, 28, 28, 25 therefore print as 1, 2, 2, 4.
                If Comp.isSession(MO) = True Or Comp.isSemiFinal(MO) = True Then

                    If GPC_StrToDbl(Comp.OssGTorTotal(SesPreResUnitID(MO, TPI), MO)) < GPC_StrToDbl(Comp.OssGTorTotal(SesPreResUnitID(MO, TPI - 1), MO)) Then

                        linecount = TPI

                    End If
                ElseIf Comp.isFinal(MO) = True Then

                    ' In finals the rank is the position within the heat. With heats of 4 lines,
                    ' the fifth entry makes prR 5, which exceeds 4, so prL moves to heat 2 and the
                    ' rank restarts at 1.
                    prR = prR + 1

                    If prR <= Comp.OssNumLines(MO, prL) Then
                        linecount = prR

                    Else
                        prL = prL + 1
                        prR = 1
                        linecount = 1

                    End If

                End If

                tf.DrawString(ValPrtTxt(linecount & ")"), myFont, XBrushes.Black, rectx, XStringFormats.TopLeft)

                ' Compact layout: one line per entry with up to two flags and the unit name.
                If useSeparateLines = False Then
                    If useNationalFlags = True Then
                        NameposX2 = FlagX + FlagWidthX + 10
                        Try
                            ' The flag file is the nationality with spaces replaced by underscores
                            ' plus ".png" in the flags folder. If loading or drawing throws, the
                            ' catch skips the flag and its 1-point frame, and the name is still
                            ' drawn.
                            ImageX = XImage.FromFile(spNationalFlagsFolder & Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 1), " ", "_") & ".png")
                            garray(MO, normalC).DrawImage(ImageX, FlagX, YPos + 3, FlagWidthX, FlagHeightX)

                            rectx = New XRect(FlagX - 1, YPos + 3 - 1, FlagWidthX + 2, FlagHeightX + 2)
                            garray(MO, normalC).DrawRectangle(spCB, rectx)
                        Catch ex As Exception

                        End Try
                        DoubleFlag = False

                        ' For a pair of two different nationalities, the second flag goes 10
                        ' points after the first and the name moves right by another flag width
                        ' plus 10. DoubleFlag is set only if that second flag was drawn.
                        If Comp.Type = "Pair" Then

                            If Comp.Nationality(SesPreResUnitID(MO, TPI), 1) <> Comp.Nationality(SesPreResUnitID(MO, TPI), 2) Then
                                NameposX2 = FlagX + FlagWidthX + 10 + FlagWidthX + 10  'in case of double flag 

                                Cextra = Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 2), " ", "_") & ".png"

                                Zextra = FlagX + FlagWidthX + 10
                                Try
                                    ImageX = XImage.FromFile(spNationalFlagsFolder & Cextra)
                                    garray(MO, normalC).DrawImage(ImageX, Zextra, YPos + 3, FlagWidthX, FlagHeightX)

                                    rectx = New XRect(Zextra - 1, YPos + 3 - 1, FlagWidthX + 2, FlagHeightX + 2)
                                    garray(MO, normalC).DrawRectangle(spCB, rectx)
                                    DoubleFlag = True
                                Catch ex As Exception

                                End Try

                            End If


                        End If

                    End If

                    ' The name may run up to the total column, or up to the CF column where that
                    ' column sits further left, and ShortenedNamePDF cuts it to fit that width in
                    ' the 14 pt font.
                    NameWidth = ADDDOBT - NameposX2
                    If Comp.hasDoubleFinal() = True Then
                        If Comp.isLastOverallSession(MO) = True Then
                            NameWidth = GoldzL - NameposX2
                        End If
                    End If

                    garray(MO, normalC).DrawString(ValPrtTxt(ShortenedNamePDF(Comp.UnitName(SesPreResUnitID(MO, TPI)), fonttextY, NameWidth)), fonttextY, XBrushes.Black, NameposX2, YPos, XStringFormats.TopLeft)

                    ' In test mode, a grey label built from the first word of each nationality is
                    ' drawn 130 points right of the name start.
                    If tpAutoTest = True Then
                        If useNationalFlags = True Then

                            defname = Nothing

                            If DoubleFlag = False Then

                                If String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), 1)) = False Then

                                    ' The test label is the text before the first space of the
                                    ' nationality plus Flag, drawn in grey to the right of the
                                    ' name; a one-word nationality is taken whole.
                                    defname = Comp.Nationality(SesPreResUnitID(MO, TPI), 1).Split(" "c)(0) & " Flag"
                                End If

                            End If

                            ' With two flags drawn, both nationalities' first words go in the
                            ' label, or only the non-empty one.
                            If DoubleFlag = True Then
                                If String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), 1)) = False And String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), 2)) = False Then
                                    defname = Comp.Nationality(SesPreResUnitID(MO, TPI), 1).Split(" "c)(0) & " " & Comp.Nationality(SesPreResUnitID(MO, TPI), 2).Split(" "c)(0) & " Flag"
                                ElseIf String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), 1)) = False Then
                                    defname = Comp.Nationality(SesPreResUnitID(MO, TPI), 1).Split(" "c)(0) & " Flag"
                                ElseIf String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), 2)) = False Then
                                    defname = Comp.Nationality(SesPreResUnitID(MO, TPI), 2).Split(" "c)(0) & " Flag"
                                End If

                            End If

                            If String.IsNullOrEmpty(defname) = False Then
                                garray(MO, normalC).DrawString(ValPrtTxt(defname), fonttextY, XBrushes.DarkGray, NameposX2 + 130, YPos, XStringFormats.TopLeft)
                            End If


                        End If
                    End If

                End If

                ' Separate-lines layout: each entry prints rider 1 and then rider 2 on consecutive
                ' lines, each with its own flag. YPos advances between the two riders, and the
                ' step after the second rider comes after the totals.
                If useSeparateLines = True Then

                    For index = 1 To 2

                        If useNationalFlags = True Then

                            NameposX2 = FlagX + FlagWidthX + 10

                            If index = 1 Then

                                ' An empty nationality gives an empty file name, so loading from
                                ' the bare folder path fails and the catch leaves that rider
                                ' without a flag.
                                If String.IsNullOrEmpty(Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 1), " ", "_")) = False Then
                                    flagFileName = Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 1), " ", "_") & ".png"

                                Else
                                    flagFileName = ""

                                End If

                            End If
                            If index = 2 Then
                                If String.IsNullOrEmpty(Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 2), " ", "_")) = False Then
                                    flagFileName = Replace(Comp.Nationality(SesPreResUnitID(MO, TPI), 2), " ", "_") & ".png"

                                Else
                                    flagFileName = ""

                                End If

                            End If

                            Try
                                ImageX = XImage.FromFile(spNationalFlagsFolder & flagFileName)
                                garray(MO, normalC).DrawImage(ImageX, FlagX, YPos + 3, FlagWidthX, FlagHeightX)

                                rectx = New XRect(FlagX - 1, YPos + 3 - 1, FlagWidthX + 2, FlagHeightX + 2)
                                garray(MO, normalC).DrawRectangle(spCB, rectx)
                            Catch ex As Exception

                            End Try

                        End If

                        ' The same width limit as in the compact layout, applied to each rider's
                        ' line.
                        NameWidth = ADDDOBT - NameposX2
                        If Comp.hasDoubleFinal() = True Then
                            If Comp.isLastOverallSession(MO) = True Then
                                NameWidth = GoldzL - NameposX2
                            End If
                        End If

                        garray(MO, normalC).DrawString(ValPrtTxt(ShortenedNamePDF(Comp.RiderName(SesPreResUnitID(MO, TPI), index), fonttextY, NameWidth)), fonttextY, XBrushes.Black, NameposX2, YPos, XStringFormats.TopLeft)

                        If tpAutoTest = True Then
                            If useNationalFlags = True Then
                                If String.IsNullOrEmpty(Comp.Nationality(SesPreResUnitID(MO, TPI), index)) = False Then

                                    riderFlagName = Comp.Nationality(SesPreResUnitID(MO, TPI), index).Split(" "c)(0) & " Flag"

                                    garray(MO, normalC).DrawString(ValPrtTxt(riderFlagName), fonttextY, XBrushes.DarkGray, NameposX2 + 130, YPos, XStringFormats.TopLeft)

                                End If
                            End If
                        End If

                        If index = 1 Then

                            YPos = YPos + IncLine
                        End If

                    Next

                End If

                '-------------------------------sesprint->2

                If useSeparateLines = False Then
                    ' In the compact layout the figures sit on the name line. With separate lines,
                    ' totY = YPos - 13 puts them between the two rider lines, which are 19 points
                    ' apart, and uses wider, taller boxes for the 20 pt font.
                    totY = YPos
                    myFont = fonttextY
                    Hypot1 = 30
                    Hypot2 = 30
                    Hypot3 = 15

                ElseIf useSeparateLines = True Then
                    totY = YPos - 13
                    myFont = fonttextstd
                    Hypot1 = 45
                    Hypot2 = 30
                    Hypot3 = 22.5

                End If


                ' Each figure is split in two: the whole part is right-aligned in a box that ends
                ' at column + Hypot1 (or + Hypot2), and any fraction part is drawn just after that
                ' edge, so the figures line up on the decimal point.
                OT = CDbl(Comp.OssTotal(SesPreResUnitID(MO, TPI), MO))

                tf.Alignment = XParagraphAlignment.Right
                rectx = New XRect(ADDDOBT, totY, Hypot1, Hypot3)
                garray(MO, normalC).DrawRectangle(penforline, rectx)
                tf.DrawString(ValPrtTxt(IntegerPart(OT)), myFont, XBrushes.Black, rectx, XStringFormats.TopLeft)
                If FractionPart(OT) <> "" Then
                    garray(MO, normalC).DrawString(ValPrtTxt(FractionPart(OT)), myFont, XBrushes.Black, ADDDOBT + Hypot1, totY, XStringFormats.TopLeft)
                End If

                ' CF and GT figures are drawn only when the session has those columns, with the
                ' same split-and-align rule as the total.
                If Comp.hasCF(MO) = True Then

                    CF = CDbl(Comp.OssCF(SesPreResUnitID(MO, TPI), MO))

                    tf.Alignment = XParagraphAlignment.Right
                    rectx = New XRect(GoldzL, totY, Hypot1, Hypot3)
                    garray(MO, normalC).DrawRectangle(penforline, rectx)
                    tf.DrawString(ValPrtTxt(IntegerPart(CF)), myFont, XBrushes.Black, rectx, XStringFormats.TopLeft)
                    If FractionPart(CF) <> "" Then
                        garray(MO, normalC).DrawString(ValPrtTxt(FractionPart(CF)), myFont, XBrushes.Black, GoldzL + Hypot1, totY, XStringFormats.TopLeft)
                    End If

                End If

                If Comp.hasGT(MO) = True Then

                    OA = CDbl(Comp.OssGT(SesPreResUnitID(MO, TPI), MO))

                    tf.Alignment = XParagraphAlignment.Right
                    rectx = New XRect(GoldzR, totY, Hypot2, Hypot3)
                    garray(MO, normalC).DrawRectangle(penforline, rectx)
                    tf.DrawString(ValPrtTxt(IntegerPart(OA)), myFont, XBrushes.Black, rectx, XStringFormats.TopLeft)
                    If FractionPart(OA) <> "" Then
                        garray(MO, normalC).DrawString(ValPrtTxt(FractionPart(OA)), myFont, XBrushes.Black, GoldzR + Hypot2, totY, XStringFormats.TopLeft)
                    End If

                End If

                ' Everything below decides the gap after this entry and whether the next entry
                ' needs a new page; normalP takes effect at the top of the next pass.
                YPos = YPos + IncLine

                ' Compact layout: heats are grouped by the last final's line counts. At a heat's
                ' end one blank line is added, and a new page is started if the next heat's lines
                ' would pass minBot; for example, YPos 700 plus 6 lines*19 = 814 breaks against a
                ' minBot of 800.
                If useSeparateLines = False Then
                    If TPI < Comp.OssNumTPI(Comp.LastFinal()) Then
                        If xcount = Comp.OssNumLines(Comp.LastFinal(), heatNum) Then
                            YPos = YPos + IncLine

                            If heatNum < Comp.OssNumHeats(Comp.LastFinal()) Then
                                If YPos + Comp.OssNumLines(Comp.LastFinal(), heatNum + 1) * IncLine > minBot Then

                                    normalP = True
                                End If

                            End If

                            xcount = 0

                            heatNum = heatNum + 1
                        End If
                    Else
                        ' From the last final's entry count onward, page breaks are judged line by
                        ' line; the first of these entries also gets the blank line before the
                        ' tie-break results.
                        If TPI = Comp.OssNumTPI(Comp.LastFinal()) Then
                            YPos = YPos + IncLine  'to create one blank line between results and TB results
                        End If

                        If YPos + IncLine > minBot Then

                            normalP = True
                        End If

                    End If
                ElseIf useSeparateLines = True Then
                    ' Sessions and semifinals with separate lines: a quarter-line gap
                    ' (CInt(19*0.25) = 5) follows each entry. At a heat's end there is a gap, a
                    ' rule across the margins and another gap. A new page starts when two more
                    ' lines would not fit, since each entry takes two.
                    If Comp.isSession(MO) = True Or Comp.isSemiFinal(MO) = True Then
                        If TPI < Comp.OssNumTPI(MO) Then
                            If xcount = Comp.OssNumLines(Comp.LastFinal(), heatNum) Then

                                YPos = YPos + CInt(IncLine * 0.25)
                                garray(MO, normalC).DrawLine(spCD, spPaperMargin, YPos, pagewid - spPaperMargin, YPos)
                                YPos = YPos + CInt(IncLine * 0.25)
                                xcount = 0

                                heatNum = heatNum + 1

                            Else
                                YPos = YPos + CInt(IncLine * 0.25)

                            End If

                            If YPos + IncLine + IncLine > minBot Then

                                normalP = True
                            End If

                        End If

                    ElseIf Comp.isFinal(MO) = True Then
                        ' Finals with separate lines: the next heat must fit at 2 lines per entry,
                        ' using CInt(19*1.125) = 21 points per line, so a 4-entry heat needs 168
                        ' points. If it does not fit, a new page starts and the rule is skipped.
                        If TPI < Comp.OssNumTPI(Comp.LastFinal()) Then

                            If xcount = Comp.OssNumLines(Comp.LastFinal(), heatNum) Then

                                If heatNum < Comp.OssNumHeats(Comp.LastFinal()) Then
                                    If YPos + Comp.OssNumLines(Comp.LastFinal(), heatNum + 1) * CInt(IncLine * 1.125) * 2 > minBot Then

                                        normalP = True
                                    End If
                                End If

                                If normalP = False Then
                                    YPos = YPos + CInt(IncLine * 0.25)
                                    garray(MO, normalC).DrawLine(spCD, spPaperMargin, YPos, pagewid - spPaperMargin, YPos)
                                    YPos = YPos + CInt(IncLine * 0.25)
                                End If

                                xcount = 0
                                heatNum = heatNum + 1

                            Else
                                YPos = YPos + CInt(IncLine * 0.25)

                            End If

                        ElseIf TPI <> Comp.OssNumTPI(Comp.LastFinal()) Then
                            If tpAutoTest = True Then
                                MsgBox("Internal Error in PrintSessionResults. X is to big!")

                            End If
                        End If

                    End If
                End If

            Next TPI

            ' The red preliminary note goes on every page of the affected session at TotY2.
            ' Without semifinals it goes on the last session while tie-break 2 is active; with
            ' semifinals it goes on the last session for tie-break 1 and on the next session for
            ' tie-break 2.
            If Comp.NumSemiFinals = 0 Then

                If MO = Comp.NumSessions Then

                    If TB_Exists(2) AndAlso TB_Status(2) = TBStatus.Active Then
                        For Y As Integer = 1 To normalC

                            garray(MO, Y).DrawString("Preliminary - Tie-breaks are not included.", fonttextY, XBrushes.Red, NameposX2, TotY2, XStringFormats.TopLeft)

                        Next
                    End If
                End If

            Else
                If MO = Comp.NumSessions AndAlso TB_Exists(1) AndAlso TB_Status(1) = TBStatus.Active Then
                    For Y As Integer = 1 To normalC
                        garray(MO, Y).DrawString("Preliminary - Tie-breaks are not included.", fonttextY, XBrushes.Red, NameposX2, TotY2, XStringFormats.TopLeft)
                    Next
                End If

                If MO = Comp.NumSessions + 1 AndAlso TB_Exists(2) AndAlso TB_Status(2) = TBStatus.Active Then
                    For Y As Integer = 1 To normalC

                        garray(MO, Y).DrawString("Preliminary - Tie-breaks are not included.", fonttextY, XBrushes.Red, NameposX2, TotY2, XStringFormats.TopLeft)
                    Next
                End If
            End If

        Next

        ' SSS, which starts at 0, becomes the total page count across the printed sessions; the
        ' footers need it, so headers and footers can only be written after all pages exist.
        For MO = FromS To ToS
            SSS = SSS + spaces(MO)

        Next

        ' normalC is reused here as a running page number across sessions, and pages are visited
        ' in the same session-then-page order in which they were added to the document.
        normalC = 0

        For MO = FromS To ToS

            For pageNum = 1 To spaces(MO)

                normalC = normalC + 1
                WritePaperHeader5(garray(MO, pageNum), s1(MO), True, True)
                WritePaperFooter2(garray(MO, pageNum), normalC, SSS, pagewid, pagehgt)

            Next

        Next

        ' The folder is created if needed, and the file name is Head plus ".pdf", for example
        ' "Summary Results.pdf". Any error during saving or logo export is shown in a message box,
        ' and the confirmation appears only for single-session prints when UserMsg is set.
        Try
            System.IO.Directory.CreateDirectory(spFullPrintFolderName)
            spFullPrintName = spFullPrintFolderName & Head & ".pdf"
            Doc.Save(spFullPrintName)
            DumpLogosToFile(Head)
            If UserMsg Then
                If fnameTexte = "One" Then
                    MsgBox("The " & Head & " has been printed to " & spFullPrintName)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region


#End Region

End Class
