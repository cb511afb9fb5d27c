' Exports the competition's results to one xlsx workbook through the OfficeOpenXml (EPPlus)
' package, with one worksheet per session index. The click handler drives the layout. For each
' qualifying session, semifinal and final it writes a title block, then for each heat a heading,
' the participant names in column B, a two-column block per race and trailing summary columns. One
' running row counter is passed to every helper, each of which writes relative to it; the handler
' shifts it by one row between calls so race headers sit one row above the participant rows. All
' data are read from the shared Comp object.
Imports System.IO
Imports System.Data.OleDb
Imports GemBox.Spreadsheet
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing

Imports System.Net.Mail

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Letters used for final headings, indexed by heat number; it is read but not filled in this
    ''' code, so it must hold an entry for every heat of every final session before the export runs.
    ''' </summary>
    Dim FinalLetter() As String


    ''' <summary>
    ''' Builds the whole workbook in memory, sheet by sheet, and saves it once at the end. X is
    ''' reused first as the sheet counter and then as the current row. The fixed layout per sheet is
    ''' a title at B2 and B4, with the first heat heading at row 10.
    ''' </summary>
    Private Sub btn_PrintAllResultsExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintAllResultsExcel.Click
        Dim F(32) As String
        Dim XNHeat As Integer
        Dim i As System.IO.FileInfo
        Dim xlWorkBook As OfficeOpenXml.ExcelPackage

        Dim xlWS As OfficeOpenXml.ExcelWorksheet()
        Dim NAfterCarry As Integer
        Dim xlR As OfficeOpenXml.ExcelRange
        Dim XNRace As Integer
        Dim SheetName As String = "Race Results"
        Dim Session As Integer = 1
        Dim X As Integer

        ' The folder name is joined straight onto the file name, so spFullPrintFolderName must
        ' already end with a path separator. If the folder cannot be created the handler shows the
        ' error and stops before any workbook exists.
        Try
            Dim extension As String = "xlsx"
            Directory.CreateDirectory(spFullPrintFolderName)
            spFullPrintName = spFullPrintFolderName & SheetName & "." & extension

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        ' An existing file is deleted so the package starts empty instead of opening the old
        ' workbook. A new FileInfo is then made so that its Exists state no longer refers to the
        ' deleted file.
        i = New FileInfo(spFullPrintName)
        If i.Exists Then
            i.Delete()
            i = New FileInfo(spFullPrintName)
        End If
        xlWorkBook = New OfficeOpenXml.ExcelPackage(i)

        Try
            ' Slots run from 0 to LastFinal and slot 0 stays empty, so the sheet for session n is
            ' xlWS(n). Every session, semifinal and final number must therefore lie between 1 and
            ' LastFinal.
            ReDim xlWS(Comp.LastFinal)
            For X = 1 To Comp.LastFinal
                ' The sheet is added under its index as a temporary name and renamed by the loops
                ' below. An index that none of the three loops covers keeps its numeric name.
                xlWS(X) = xlWorkBook.Workbook.Worksheets.Add(X)
            Next
            For Session = 1 To Comp.LastSession
                xlWS(Session).Name = "Session " & Session
                ' A solid white fill on every cell hides the default gridlines, giving a plain
                ' printed look.
                xlWS(Session).Cells.Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid
                xlWS(Session).Cells.Style.Fill.BackgroundColor.SetColor(Color.White)


                xlR = xlWS(Session).Cells(2, 2, 2, 2)
                xlR.Value = Comp.Name
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                xlR = xlWS(Session).Cells(4, 2, 4, 2)
                xlR.Value = Comp.Location & ", " & Comp.Duration
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                ' Row bookkeeping for each heat, worked for a heading at row 10 and 8 lines. The
                ' heading is at row 10 and the participants are at rows 13 to 20. X then drops to
                ' 12, where the race headers go, and rises to 13 for the race results. It drops
                ' back to 12 for the summary columns and finally becomes 12+8+5=25 for the next
                ' heading.
                X = 10
                For XNHeat = 1 To Comp.OssNumHeats(Session)
                    Print_All_Heading(xlWS(Session), X, "Session " & Session & ", Heat " & XNHeat)
                    X = X + 3

                    Print_All_Partisipants(xlWS(Session), Session, XNHeat, X, Comp.OssNumLines(Session, XNHeat))

                    ' The race helpers put their header row at X and their body at X+1 to X+L, so
                    ' X is moved one row above the first participant here.
                    X = X - 1

                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_One_Race(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    ' The result writer fills rows X to X+L-1, so X goes back to the first
                    ' participant row. These are the same rows as the race body drawn above.
                    X = X + 1
                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_Race_Results(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    ' The summary helpers are called with the header row again. NAfterCarry
                    ' numbers the summary columns after the last race, starting at 1, and grows by
                    ' one for each column drawn.
                    X = X - 1
                    NAfterCarry = 1
                    If Comp.OssUsePP(Session, XNHeat) Then
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, False, "Penalty Points", "XpointsX")
                        NAfterCarry = NAfterCarry + 1
                    End If

                    Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Total", "XTotalX")
                    NAfterCarry = NAfterCarry + 1

                    ' Only sessions after the first draw Carried Forward and Grand Total columns;
                    ' the first session gets penalty points (optional), Total and Pos. only.
                    If Session > 1 Then
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Carried Forward", "XForwrdX")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Grand Total", "XTotalX")
                        NAfterCarry = NAfterCarry + 1
                    End If
                    Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Pos.", "XPos.X")
                    NAfterCarry = NAfterCarry + 1

                    ' The counter restarts at 1 so each value column lines up with the header
                    ' column drawn above. The optional PP, Tot, CF, GT and Pos calls must stay in
                    ' the same order and under the same conditions as the header calls.
                    NAfterCarry = 1
                    If Comp.OssUsePP(Session, XNHeat) Then
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "PP")
                        NAfterCarry = NAfterCarry + 1
                    End If
                    Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Tot")
                    NAfterCarry = NAfterCarry + 1

                    If Session > 1 Then
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "CF")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "GT")
                        NAfterCarry = NAfterCarry + 1
                    End If
                    Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Pos")
                    NAfterCarry = NAfterCarry + 1

                    ' X is the race header row here, so the next heading lands L+5 rows below it.
                    ' That leaves four blank rows after the last participant.
                    X = X + Comp.OssNumLines(Session, XNHeat) + 5

                Next XNHeat
            Next Session

            ' Semifinal sheets use the same row and column layout as the session sheets. They get
            ' no Carried Forward or Grand Total columns, only the optional penalty points, Total
            ' and Pos.
            For Session = Comp.FirstSemiFinal To Comp.LastSemiFinal
                xlWS(Session).Name = "Semifinal"
                xlWS(Session).Cells.Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid
                xlWS(Session).Cells.Style.Fill.BackgroundColor.SetColor(Color.White)


                xlR = xlWS(Session).Cells(2, 2, 2, 2)
                xlR.Value = Comp.Name
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                xlR = xlWS(Session).Cells(4, 2, 4, 2)
                xlR.Value = Comp.Location & ", " & Comp.Duration
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                X = 10
                For XNHeat = 1 To Comp.OssNumHeats(Session)
                    Print_All_Heading(xlWS(Session), X, "Semifinal " & XNHeat)
                    X = X + 3

                    Print_All_Partisipants(xlWS(Session), Session, XNHeat, X, Comp.OssNumLines(Session, XNHeat))

                    X = X - 1
                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_One_Race(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    X = X + 1
                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_Race_Results(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    X = X - 1
                    NAfterCarry = 1
                    If Comp.OssUsePP(Session, XNHeat) Then
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, False, "Penalty Points", "XpointsX")
                        NAfterCarry = NAfterCarry + 1
                    End If

                    Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Total", "XTotalX")
                    NAfterCarry = NAfterCarry + 1

                    Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Pos.", "XPos.X")
                    NAfterCarry = NAfterCarry + 1


                    NAfterCarry = 1
                    If Comp.OssUsePP(Session, XNHeat) Then
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "PP")
                        NAfterCarry = NAfterCarry + 1
                    End If
                    Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Tot")
                    NAfterCarry = NAfterCarry + 1

                    Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Pos")
                    NAfterCarry = NAfterCarry + 1


                    X = X + Comp.OssNumLines(Session, XNHeat) + 5

                Next XNHeat
            Next Session

            '------------------------------------------------------------------------------

            For Session = Comp.FirstFinal To Comp.LastFinal
                ' Sheet names depend on whether the competition has a double final. A first final
                ' of a pair is named "1st finals" and any other final in that case is named "2nd
                ' finals".
                If Not Comp.hasDoubleFinal Then
                    xlWS(Session).Name = "Finals"
                Else
                    If Comp.isFirstDblFinal(Session) Then
                        xlWS(Session).Name = "1st finals"
                    Else
                        xlWS(Session).Name = "2nd finals"
                    End If
                End If

                xlWS(Session).Cells.Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid
                xlWS(Session).Cells.Style.Fill.BackgroundColor.SetColor(Color.White)

                xlR = xlWS(Session).Cells(2, 2, 2, 2)
                xlR.Value = Comp.Name
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                xlR = xlWS(Session).Cells(4, 2, 4, 2)
                xlR.Value = Comp.Location & ", " & Comp.Duration
                xlR.Style.Font.Bold = True
                xlR.Style.Font.Italic = True
                xlR.Style.Font.Size = 24

                X = 10

                For XNHeat = 1 To Comp.OssNumHeats(Session)
                    ' The heading is built from FinalLetter by heat number, for example "A Final"
                    ' when FinalLetter(1) holds "A".
                    Print_All_Heading(xlWS(Session), X, FinalLetter(XNHeat) & " Final")
                    X = X + 2
                    ' The red note takes the row between the heading and the participants, but
                    ' only for the heat numbered B_FinalNum when lower finals are used. X advances
                    ' by three rows either way, so the participants start at the same row as on
                    ' other sheets.
                    If Comp.LowerFinals And XNHeat = Comp.B_FinalNum Then
                        Print_DerivedFromSF(xlWS(Session), X)

                    End If
                    X = X + 1

                    Print_All_Partisipants(xlWS(Session), Session, XNHeat, X, Comp.OssNumLines(Session, XNHeat))
                    X = X - 1

                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_One_Race(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    X = X + 1

                    For XNRace = 1 To Comp.OsxNumRaces(Session, XNHeat)
                        Print_All_Race_Results(xlWS(Session), Session, XNHeat, XNRace, X, Comp.OssNumLines(Session, XNHeat))
                    Next XNRace
                    X = X - 1

                    ' A single final, or the first of a double final, draws penalty points
                    ' (optional), Total, then Carried Forward and Grand Total when Comp reports
                    ' them for this session, then Pos. A final session that matches neither this
                    ' test nor the second-final test below gets race columns but no summary
                    ' columns.
                    If (Comp.isFinal(Session) And Not Comp.hasDoubleFinal) Or Comp.isFirstDblFinal(Session) Then
                        NAfterCarry = 1
                        If Comp.OssUsePP(Session, XNHeat) Then
                            Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, False, "Penalty Points", "XPointsX")
                            NAfterCarry = NAfterCarry + 1
                        End If

                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Total", "XTotalX")
                        NAfterCarry = NAfterCarry + 1

                        ' The header and value calls for CF and GT test the same hasCF and hasGT
                        ' flags, so the columns keep their alignment.
                        If Comp.hasCF(Session) Then
                            Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Carried Forward", "XForwrdX")
                            NAfterCarry = NAfterCarry + 1
                        End If

                        If Comp.hasGT(Session) Then
                            Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Grand Total", "XTotalX")
                            NAfterCarry = NAfterCarry + 1
                        End If

                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Pos.", "XPos.X")
                        NAfterCarry = NAfterCarry + 1

                        NAfterCarry = 1
                        If Comp.OssUsePP(Session, XNHeat) Then
                            Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "PP")
                            NAfterCarry = NAfterCarry + 1
                        End If
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Tot")
                        NAfterCarry = NAfterCarry + 1
                        If Comp.hasCF(Session) Then
                            Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "CF")
                            NAfterCarry = NAfterCarry + 1
                        End If
                        If Comp.hasGT(Session) Then
                            Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "GT")
                            NAfterCarry = NAfterCarry + 1
                        End If
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Pos")
                        NAfterCarry = NAfterCarry + 1
                    End If


                    ' The second of a double final always draws Carried Forward and Grand Total,
                    ' without consulting hasCF or hasGT.
                    If Comp.isSecondDblFinal(Session) Then
                        NAfterCarry = 1
                        If Comp.OssUsePP(Session, XNHeat) Then
                            Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, False, "Penalty Points", "XPointsX")
                            NAfterCarry = NAfterCarry + 1
                        End If
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Total", "XTotalX")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Carried Forward", "XForwrdX")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Grand Total", "XTotalX")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Kolonner(xlWS(Session), Session, X, Comp.OssNumLines(Session, XNHeat), Comp.OsxNumRaces(Session, XNHeat), NAfterCarry, True, "Pos.", "XPos.X")
                        NAfterCarry = NAfterCarry + 1

                        NAfterCarry = 1
                        If Comp.OssUsePP(Session, XNHeat) Then
                            Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "PP")
                            NAfterCarry = NAfterCarry + 1
                        End If
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Tot")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "CF")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "GT")
                        NAfterCarry = NAfterCarry + 1
                        Print_All_Summerings_Results(xlWS(Session), X, Session, XNHeat, Comp.OsxNumRaces(Session, XNHeat), Comp.OssNumLines(Session, XNHeat), NAfterCarry, "Pos")
                        NAfterCarry = NAfterCarry + 1
                    End If
                    X = X + Comp.OssNumLines(Session, XNHeat) + 5

                Next XNHeat
            Next Session
            ' A save failure is shown to the user and not rethrown. The outer Finally still
            ' disposes the package.
            Try
                xlWorkBook.Save()
                MsgBox("The " & SheetName & " has been printed to " & spFullPrintName)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Finally
            ' This block runs whichever way the workbook-building block ends, so the package is
            ' released even when one of the helpers throws.
            If xlWorkBook IsNot Nothing Then
                xlWorkBook.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes a heat heading into column B of row X, in bold italic at size 20. This is smaller
    ''' than the size 24 sheet title.
    ''' </summary>
    Private Sub Print_All_Heading(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal X As Integer, ByVal Heading As String)
        Dim xlR As OfficeOpenXml.ExcelRange
        xlR = xlWS.Cells(X, 2, X, 2)
        xlR.Value = Heading
        xlR.Style.Font.Bold = True
        xlR.Style.Font.Italic = True
        xlR.Style.Font.Size = 20
    End Sub
    Private Sub Print_DerivedFromSF(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal X As Integer)
        ' sheet을 입력(xlWS), X row, xlR column =2
        Dim xlR As OfficeOpenXml.ExcelRange
        ' The text wraps within column B, which the participant helper sets to width 30.
        xlR = xlWS.Cells(X, 2, X, 2)
        xlR.Value = "Derived from the Semi-Finals"
        xlR.Style.Font.Bold = True
        xlR.Style.Font.Italic = True
        xlR.Style.Font.Size = 14
        xlR.Style.WrapText = True
        xlR.Style.Font.Color.SetColor(Color.Red)
    End Sub
    ''' <summary>
    ''' Writes the L participant names of session S, heat H into column B, from row X down to row
    ''' X+L-1. For example, X=13 and L=8 fill rows 13 to 20.
    ''' </summary>
    Private Sub Print_All_Partisipants(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal S As Integer, ByVal H As Integer, ByVal X As Integer, ByVal L As Integer)
        Dim XN, LC As Integer

        LC = X + L - 1
        Dim xlR As OfficeOpenXml.ExcelRange
        xlR = xlWS.Cells(X, 2, LC, 2)

        ' Borders, column width, row heights and fonts are set only when there are at least two
        ' lines. With one line the name is written without that styling, and with zero lines
        ' nothing is written.
        If L > 1 Then
            xlR.Style.Border.Left.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Right.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Top.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Bottom.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.BorderAround(OfficeOpenXml.Style.ExcelBorderStyle.Thick)
            xlWS.Column(2).Width = 30
            ' tpAutoTest switches to taller rows and a larger bold font; otherwise rows are 15
            ' high with a 12 point regular font.
            If Not tpAutoTest Then
                For XN = X To LC
                    xlWS.Row(XN).Height = 15
                Next XN
                xlR.Style.Font.Size = 12
                xlR.Style.Font.Bold = False
            Else
                For XN = X To LC
                    xlWS.Row(XN).Height = 20
                Next XN
                xlR.Style.Font.Size = 14
                xlR.Style.Font.Bold = True
            End If
        End If
        For XN = 1 To L
            xlR = xlWS.Cells(X + XN - 1, 2, X + XN - 1, 2)
            xlR.Value = Comp.OssUnitName(S, H, XN)

        Next XN
    End Sub
    ''' <summary>
    ''' Draws the frame for race R: a merged header cell holding the race name on row X, and a
    ''' bordered body on rows X+1 to X+L. Each race takes two columns, 2R+1 and 2R+2.
    ''' </summary>
    Private Sub Print_All_One_Race(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal X As Integer, ByVal L As Integer)
        Dim XL, LCD As Integer
        ' Worked example: R=1 gives columns 3 and 4 (C and D), and R=2 gives columns 5 and 6. Race
        ' 1 therefore starts right after the participant column B.
        XL = 2 * R
        LCD = XL + 1
        Dim xlR As OfficeOpenXml.ExcelRange

        xlR = xlWS.Cells(X, XL + 1, X, XL + 2)
        xlR.Style.Border.Left.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
        xlR.Style.Border.Right.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
        xlR.Style.Border.Top.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
        xlR.Style.Border.Bottom.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
        xlR.Style.Border.BorderAround(OfficeOpenXml.Style.ExcelBorderStyle.Thick)
        xlR.Style.WrapText = True
        ' The header row is made 50 high so that wrapped race names fit in the narrow merged cell.
        xlWS.Row(X).Height = 50
        If Not tpAutoTest Then
            xlR.Style.Font.Size = 8
            xlR.Style.Font.Bold = False
        Else
            xlR.Style.Font.Size = 14
            xlR.Style.Font.Bold = True
        End If

        ' The race name goes into the left cell before the two cells are merged, because a merged
        ' range shows the value of its top-left cell.
        xlR = xlWS.Cells(X, XL + 1, X, XL + 1)
        xlR.Value = Comp.OsxRaces(S, H, R)

        xlR = xlWS.Cells(X, XL + 1, X, XL + 2)
        xlR.Merge = True

        If L > 1 Then

            ' The body of the race frame is bordered and centred only when there are at least two
            ' lines, matching the rule in the participant helper.
            xlR = xlWS.Cells(X + 1, XL + 1, X + L + 0, XL + 2)
            xlR.Style.Border.Left.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Right.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Top.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.Bottom.Style = OfficeOpenXml.Style.ExcelBorderStyle.Thin
            xlR.Style.Border.BorderAround(OfficeOpenXml.Style.ExcelBorderStyle.Thick)

            xlR.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Center
            xlWS.Column(XL + 2).Width = 6
            If Not tpAutoTest Then
                xlWS.Column(XL + 1).Width = 4
                xlR.Style.Font.Size = 8
                xlR.Style.Font.Bold = False
            Else
                xlWS.Column(XL + 1).Width = 6
                xlR.Style.Font.Size = 12
                xlR.Style.Font.Bold = True
            End If

        End If

        ' The second column of each race is shaded light yellow. In tpAutoTest mode both its fill
        ' and its font are set to white, so any values written there do not show.
        xlR = xlWS.Cells(X + 1, XL + 2, X + L + 0, XL + 2)
        xlR.Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid
        xlR.Style.Fill.BackgroundColor.SetColor(Color.LightYellow)
        If tpAutoTest Then
            xlR.Style.Fill.BackgroundColor.SetColor(Color.White)
            xlR.Style.Font.Color.SetColor(Color.White)
        End If

    End Sub
    ''' <summary>
    ''' Writes race R's values for each line. OssRRE goes to column 2R+1 and OssRRS to column 2R+2,
    ''' on rows X to X+L-1, which X must equal to the first participant row.
    ''' </summary>
    Private Sub Print_All_Race_Results(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal X As Integer, ByVal L As Integer)
        Dim LCD As Integer = R * 2
        Dim XN As Integer
        Dim xlR As OfficeOpenXml.ExcelRange

        For XN = 1 To L
            xlR = xlWS.Cells(X + XN - 1, LCD + 1, X + XN - 1, LCD + 1)
            ' An empty string leaves the cell blank. Any other value is stored as a Single, so a
            ' string that is not numeric makes CSng throw and stops the export.
            If Comp.OssRRE(S, H, R, XN) <> "" Then
                xlR.Value = (CSng(Comp.OssRRE(S, H, R, XN)))
            End If
        Next XN
        ' The second column is filled in a separate pass with the same row range as the first.
        For XN = 1 To L
            xlR = xlWS.Cells(X + XN - 1, LCD + 2, X + XN - 1, LCD + 2)
            If Comp.OssRRS(S, H, R, XN) <> "" Then
                xlR.Value = (CSng(Comp.OssRRS(S, H, R, XN)))
            End If
        Next XN

    End Sub

End Class
