Imports ZalvaRel.M12
Imports ZalvaRel.M14

''' <summary>The score sheets' printouts to PDF and the Excel export (issue: score sheets printouts).</summary>
<Collection("UI")>
Public Class OssPrintTests

    ''' <summary>
    ''' Stores closed heats into the competition as the score sheets hold them, for parts 1 to
    ''' lastS: in every race a line scores 5 minus its line number, except race 1 where a unit
    ''' scores its own number (u5 scores 5), so every total differs. Parts with CF carry the
    ''' previous part's total, and a semi-final's or final's draw is the four best grand totals.
    ''' </summary>
    Private Shared Sub StoreClosedHeats(lastS As Integer)
        ' Stores the parts in order, because a part with CF reads the totals stored for part s - 1
        ' in the pass before.
        For s As Integer = 1 To lastS
            If s > Comp.NumSessions Then
                Dim best = {"u5", "u8", "u6", "u1"}
                For l As Integer = 1 To 4 : Comp.OssDraw(s, 1, l) = best(l - 1) : Next
            End If
            For h As Integer = 1 To Comp.OssNumHeats(s)
                For l As Integer = 1 To Comp.OssNumLines(s, h)
                    Dim sum As Integer = 0
                    For r As Integer = 1 To Comp.OsxNumRaces(s, h)
                        sum += If(r = 1, CInt(Comp.OssDraw(s, h, l).Substring(1)), 5 - l)
                        Comp.OssRRE(s, h, r, l) = CStr(If(r = 1, CInt(Comp.OssDraw(s, h, l).Substring(1)), 5 - l))
                        ' The running sum after race r is stored beside each result, so the sheets
                        ' show pairs such as 4 4, 4 8, 4 12.
                        Comp.OssRRS(s, h, r, l) = CStr(sum)
                    Next
                    Comp.OssTotal(s, h, l) = CStr(sum)
                    If Comp.hasCF(s) Then
                        ' The carried-forward value is read by the line's unit id from part s - 1,
                        ' so it follows the unit even when the draw moves it to another line.
                        Comp.OssCF(s, h, l) = Comp.OssTotal(Comp.OssDraw(s, h, l), s - 1)
                        ' Grand total is this part's sum plus the carried total. Germany in
                        ' session 2 has 17 + 21 = 38.
                        Comp.OssGT(s, h, l) = CStr(sum + CInt(Comp.OssCF(s, h, l)))
                    End If
                    ' Positions are the line numbers, whatever the totals are.
                    Comp.OssPos(s, h, l) = CStr(l)
                Next
                For r As Integer = 1 To Comp.OsxNumRaces(s, h) : Comp.OssRS(s, h, r) = RaceStatus.Closed : Next
                Comp.OssHS(s, h) = HeatStatus.Closed
            Next
        Next
        Comp.SesPreResCreated = lastS
    End Sub

    ''' <summary>Opens the score sheets once (after setUp), stores the closed heats of parts 1 to lastS (and what more stores), and opens them again.</summary>
    Private Shared Function ScoredSheets(f As frm_Start, lastS As Integer, Optional more As Action = Nothing, Optional setUp As Action = Nothing) As frm_OSS
        OpenTestComp(f)
        ' setUp runs before the first opening, so the sheets are built with any added semi-final
        ' or second final.
        If setUp IsNot Nothing Then setUp()
        ' The sheets are opened and closed once before the heats are stored, so the stored results
        ' come after whatever that opening sets up.
        OssTests.OpenScoreSheets(f).Close()
        Pump()
        StoreClosedHeats(lastS)
        ' more runs after the heats are stored, so it can overwrite single stored values.
        If more IsNot Nothing Then more()
        ' Comp is written to the competition file before the sheets are opened again.
        WriteCompFile(sp_CompFileName)
        Return OssTests.OpenScoreSheets(f)
    End Function

    ''' <summary>The lines of the PDF in the print folder in the order they were drawn (pdftotext -raw).</summary>
    Friend Shared Function PdfLines(name As String) As String()
        ' "-" sends pdftotext's text to standard output. Splitting on form feeds as well as line
        ' feeds joins all pages into one list, and blank lines are dropped.
        Return Run("pdftotext", "-raw """ & spFullPrintFolderName & name & ".pdf"" -").Split({vbLf, vbFormFeed}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function Run(tool As String, args As String) As String
        Dim p = Process.Start(New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' All output is read before WaitForExit; waiting first could block once the tool fills the
        ' redirected pipe.
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return text
    End Function

    ''' <summary>Raises the Click event of a control that has no PerformClick, as a mouse click does.</summary>
    Private Shared Sub Click(c As Control)
        ' OnClick is protected, so it is called through reflection with the instance flags.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub PrintButtons_WriteSummaryAndPartResults()
        Dim f As frm_Start = StartProgram()
        Try
            ' Parts 1 to 3 hold closed heats: two sessions and the A-Final.
            Dim oss As frm_OSS = ScoredSheets(f, 3)
            Dim msgs = WithDialogs(Sub()
                                       oss.btn_PrintSession1.PerformClick()
                                       oss.btn_PrintSession2.PerformClick()
                                       oss.btn_PrintFinals1.PerformClick()
                                   End Sub)
            ' One of these messages comes from each of the three print buttons.
            Assert.Equal(3, msgs.Where(Function(m) m.StartsWith("Print Session Summary")).Count())
            ' The path ends with forward slashes and a folder named after the competition file.
            Assert.Contains(msgs, Function(m) m.EndsWith("Print/" & IO.Path.GetFileNameWithoutExtension(TestCompFile) & "/Results Finals.pdf"))
            Dim s1 = PdfLines("Results Session 1")
            Assert.Equal({"Team Total", "1) Germany 21", "2) France 18", "3) Norway 17", "4) Ireland 15", "5) Sweden 14", "6) Wales 12", "7) Denmark 11", "8) Finland 8",
                          "Test Cup", "Oslo, 14 Dec 2026", "Results Session 1"}, s1.Take(12))
            ' Columns are part total, carried forward and grand total. Wales has 24 + 12 = 36, so
            ' it comes second behind Germany's 38.
            Assert.Equal({"Carried Grand", "Team Total Forward Total", "1) Germany 17 21 38", "2) Wales 24 12 36", "3) France 14 18 32", "4) Norway 13 17 30", "5) Finland 20 8 28"},
                         PdfLines("Results Session 2").Take(7))
            ' The final's fixed draw u5, u8, u6, u1 gives 5 + 16 = 21, 8 + 12 = 20, 6 + 8 = 14 and
            ' 1 + 4 = 5.
            Assert.Equal({"Team Total", "A", "1) Germany 21", "2) Wales 20", "3) France 14", "4) Norway 5"}, PdfLines("Results Finals").Take(6))
            ' The summary holds every part, one after another.
            Dim all = PdfLines("Summary Results")
            Assert.Equal({"Results Session 1", "Results Session 2", "Results Finals"}, all.Where(Function(l) l.StartsWith("Results")))
            ' The first line of each part, in print order, shows session 1's total, then session
            ' 2's total, carry and grand total, then the final's total.
            Assert.Equal({"1) Germany 21", "1) Germany 17 21 38", "1) Germany 21"}, all.Where(Function(l) l.StartsWith("1)")))
            ' The first 19 characters hold the footer of the last page: three parts, three pages.
            Assert.Equal("Page 3 of 3 Printed", all.Last().Substring(0, 19))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PreviewLabel_InAutoTest_PrintsThePartAlone()
        Dim f As frm_Start = StartProgram()
        Try
            ' Norway's total has a fraction, which is printed to one decimal.
            Dim oss As frm_OSS = ScoredSheets(f, 3, Sub()
                                                       For h As Integer = 1 To 2
                                                           For l As Integer = 1 To 4
                                                               If Comp.OssUnitName(2, h, l) = "Norway" Then Comp.OssTotal(2, h, l) = "13.3"
                                                           Next
                                                       Next
                                                   End Sub)
            ' In auto test a click on the preview label prints with no dialog, which the next
            ' assertion checks.
            tpAutoTest = True
            Assert.Empty(WithDialogs(Sub() Click(oss.lbl_PrintSession2)))
            Assert.Contains("4) Norway 13.3 17 30", PdfLines("Results Session 2"))
            ' A single part printed this way writes no summary file.
            Assert.False(IO.File.Exists(spFullPrintFolderName & "Summary Results.pdf"))
        Finally
            ' The flag is reset in Finally, so the other tests in the UI collection run without
            ' it.
            tpAutoTest = False
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ScoreSheetAndHeatInfoButtons_PrintAHeatAPage()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = ScoredSheets(f, 3)
            Dim msgs = WithDialogs(Sub()
                                       oss.btn_PrintPSSAll.PerformClick()
                                       oss.btn_PrintPSSFinalsOnly.PerformClick()
                                       oss.btn_PrintAddInfoSessions.PerformClick()
                                       oss.btn_PrintAddInfoFinals.PerformClick()
                                   End Sub)
            ' Takes the document name between "The " and " has been" in each message.
            Assert.Equal({"Score Sheets", "Score Sheets Finals", "Heat Info Sessions", "Heat Info Finals"},
                         msgs.Select(Function(m) m.Substring(m.IndexOf("The ") + 4, m.IndexOf(" has been") - m.IndexOf("The ") - 4)))
            ' The paper score sheets are empty: names and colours, no results.
            Dim pss = PdfLines("Score Sheets")
            ' One sheet per heat: two heats in each session, then the final's single heat.
            Assert.Equal({"Session 1, Heat 1", "Session 1, Heat 2", "Session 2, Heat 1", "Session 2, Heat 2", "A-Final"}, pss.Where(Function(l) l.Contains("Heat ") OrElse l = "A-Final"))
            ' On the final's sheet each team is followed by its riding colours, in draw order.
            Assert.Equal({"Germany", "GER", "Wales", "WAL", "France", "FRA", "Norway", "NOR"}, pss.SkipWhile(Function(l) l <> "A-Final").SkipWhile(Function(l) l <> "Germany").Take(8))
            Assert.StartsWith("Page 5 of 5", pss.Last())
            ' "21" appears in totals, so finding it only in footers shows no results are printed.
            Assert.DoesNotContain(pss, Function(l) l.Contains("21") AndAlso Not l.StartsWith("Page "))
            ' Intersect keeps the PDF's order and drops repeats. Sweden is left out because it is
            ' not in the final's draw.
            Assert.Equal({"A-Final", "Germany", "Wales", "France", "Norway"}, PdfLines("Score Sheets Finals").Intersect({"A-Final", "Germany", "Wales", "France", "Norway", "Sweden"}))
            Dim info = PdfLines("Heat Info Sessions")
            Assert.Equal({"Session 1, Heat 1", "Norway Riding Colours: NOR Trainer:", "Norway Rider 1 Norway Rider 2 Norway Rider 3 Norway Rider 4 Norway Rider 5"}, info.Take(3))
            ' Four pages: the four session heats, one page each.
            Assert.Equal(4, info.Where(Function(l) l.StartsWith("Page ")).Count())
            Assert.Equal({"A-Final", "Germany Riding Colours: GER Trainer:"}, PdfLines("Heat Info Finals").Take(2))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AllResultsPdf_AndIndividualEndResults_ShowTheStoredResults()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = ScoredSheets(f, 3)
            Dim msgs = WithDialogs(Sub()
                                       oss.btn_PrintAllResultsPDF.PerformClick()
                                       oss.btn_PrintIndividualEndResults.PerformClick()
                                   End Sub)
            Assert.Equal(2, msgs.Where(Function(m) m.Contains("has been printed to")).Count())
            ' Each line: the race results and their running sums, then total and position.
            Dim all = PdfLines("Score Sheets with Results")
            Assert.Equal({"Finland", "FIN", "4 4 4 8 4 12 4 16 4 20 20 8 28 1"}, all.SkipWhile(Function(l) l <> "Session 2, Heat 1").SkipWhile(Function(l) l <> "Finland").Take(3))
            Assert.Contains("1 1 1 2 1 3 1 4 1 5 5 4", all)
            Dim ind = PdfLines("Individual End Results")
            ' The third and forty-first lines hold the first and the last ranked rider.
            Assert.Equal({"1) Germany Rider 1 Germany Pony 1 A, 21 points", "16) Norway Rider 5 Norway Pony 5 A, 5 points"}, {ind(2), ind(40)})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AllResultsExcel_OneSheetAPart_WithTheStoredResults()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = ScoredSheets(f, 3)
            Assert.Single(WithDialogs(Sub() oss.btn_PrintAllResultsExcel.PerformClick()))
            Using p As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(spFullPrintFolderName & "Race Results.xlsx"))
                Dim ws = p.Workbook.Worksheets
                Assert.Equal({"Session 1", "Session 2", "Finals"}, ws.Select(Function(w) w.Name))
                ' Row reads 15 displayed texts from column B onward. Worksheets are indexed from 1
                ' here, so ws(2) is the Session 2 sheet.
                Dim Row = Function(w As Integer, r As Integer) Enumerable.Range(2, 15).Select(Function(c) ws(w).Cells(r, c).Text).ToArray()
                Assert.Equal({"Test Cup", "Oslo, 14 Dec 2026", "Session 2, Heat 2"}, {ws(2).Cells(2, 2).Value, ws(2).Cells(4, 2).Value, ws(2).Cells(21, 2).Value})
                Assert.Equal({"", "Hurdle Race", "", "Mug Race", "", "Pyramid Race", "", "Bending", "", "Flag Race", "", "Total", "Carried Forward", "Grand Total", "Pos."}, Row(2, 23))
                Assert.Equal({"Norway", "1", "1", "3", "4", "3", "7", "3", "10", "3", "13", "13", "17", "30", "2"}, Row(2, 25))
                ' The final has no carried or grand total, so those cells are empty.
                Assert.Equal({"Wales", "8", "8", "3", "11", "3", "14", "3", "17", "3", "20", "20", "2", "", ""}, Row(3, 14))
                Assert.Equal({"A Final", "Pos."}, {ws(3).Cells(10, 2).Value, ws(3).Cells(12, 14).Value})
                Assert.Equal("Total", ws(1).Cells(12, 13).Value)
                ' Session 1 has no carried column, so its last two cells are empty.
                Assert.Equal({"Wales", "8", "8", "1", "9", "1", "10", "1", "11", "1", "12", "12", "4", "", ""}, Row(1, 27))
            End Using
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TieBreakPanelPrint_WritesTheTiedUnitsAndPoints()
        Dim f As frm_Start = StartProgram()
        Try
            ' Finland wins 2 more points in the last race of session 2 and ties with Norway at 30
            ' for the last place in the final.
            Dim oss As frm_OSS = ScoredSheets(f, 2, Sub()
                                                        ' Race 5 of Finland's line becomes 6 instead of 4.
                                                        ' That lifts its running sum and total to 22 and its
                                                        ' grand total to 22 + 8 = 30, equal to Norway's.
                                                        Comp.OssRRE(2, 1, 5, 1) = "6" : Comp.OssRRS(2, 1, 5, 1) = "22"
                                                        Comp.OssTotal(2, 1, 1) = "22" : Comp.OssGT(2, 1, 1) = "30"
                                                        ' One tie-break group of two units, u4 and u1, is
                                                        ' marked active on panel 2.
                                                        Comp.TB2_Exists = True : Comp.TB2_Status = TBStatus.Active
                                                        Comp.TB2_NumGroups = 1 : Comp.TB2_NumTPIinGroups(1) = 2
                                                        Comp.TB2_UnitID(1, 1) = "u4" : Comp.TB2_UnitID(1, 2) = "u1"
                                                    End Sub)
            ' The print button of the panel is shown in auto test only.
            Dim msgs = WithDialogs(Sub() Click(AllControls(oss).OfType(Of Button).First(Function(b) b.Text = "Print_TB")))
            Assert.Equal({"TB Panel 2 printed: The displayed TieBreak Panel has been printed"}, msgs)
            ' Blank lines and lines starting with "*" are skipped, and runs of spaces are
            ' collapsed before comparing.
            Assert.Equal({"TB group 1:", "Finland 30", "Norway 30"},
                         IO.File.ReadAllLines(spFullPrintFolderName & "TieBreakPanel2.txt").Where(Function(l) l.Trim() <> "" AndAlso Not l.StartsWith("*")).Select(Function(l) String.Join(" ", l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NationalFlags_DrawnFromTheFlagsFolder_MissingOnesLeftBlank()
        Dim f As frm_Start = StartProgram()
        Try
            Dim oss As frm_OSS = ScoredSheets(f, 3, Sub()
                                                        Comp.UseNationalFlags = True
                                                        ' Each unit's nationality is its name, so a flag is
                                                        ' looked up under the team's name.
                                                        For Each u In {"u1", "u2", "u3", "u4", "u5", "u6", "u7", "u8"} : Comp.Nationality(u, 1) = Comp.UnitName(u) : Next
                                                    End Sub)
            Using flag As New Bitmap(30, 20), g As Graphics = Graphics.FromImage(flag)
                g.Clear(Color.Red)
                ' Only Norway gets a flag file: a plain red 30 by 20 PNG.
                flag.Save(spNationalFlagsFolder & "Norway.png", Imaging.ImageFormat.Png)
            End Using
            WithDialogs(Sub()
                            oss.btn_PrintSession1.PerformClick()
                            oss.btn_PrintPSSAll.PerformClick()
                        End Sub)
            ' Norway is in one line of the session's results and on three score sheets.
            Assert.Equal(1, ImageCount("Results Session 1"))
            Assert.Equal(3, ImageCount("Score Sheets"))
            ' A unit with no flag file is still printed, with its text.
            Assert.Contains("8) Finland 8", PdfLines("Results Session 1"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BothFinalsButton_PrintsTheSecondFinalWithTheFirstCarriedForward()
        Dim f As frm_Start = StartProgram()
        Try
            ' A second final of one heat, like the first.
            Dim oss As frm_OSS = ScoredSheets(f, 4, setUp:=Sub()
                                                                ' Part 4 becomes a second final of one heat with
                                                                ' four lines and the five race names of part 3.
                                                                Comp.NumFinals = 2 : Comp.NumHeats(4) = 1 : Comp.NumLines(4, 1) = 4 : Comp.NumRaces(4) = 5
                                                                For r As Integer = 1 To 5 : Comp.RaceName(4, r) = Comp.RaceName(3, r) : Next
                                                            End Sub)
            Assert.Contains(WithDialogs(Sub() oss.btn_PrintFinalsAll.PerformClick()), Function(m) m.EndsWith("/Results all Finals.pdf"))
            ' Per line: the second final's total, the first final's, and their sum.
            Assert.Equal({"2nd.", "1st. Grand", "Team Final", "Final Total", "A", "1) Germany 21", "21 42", "2) Wales 20", "20 40"}, PdfLines("Results all Finals").Take(9))
            ' The summary then holds four parts, the first final printed under its own title.
            Assert.Equal({"Results Session 1", "Results Session 2", "Results 1st. Finals", "Results all Finals"}, PdfLines("Summary Results").Where(Function(l) l.StartsWith("Results")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SemiFinalButtons_PrintTheSemiFinal()
        Dim f As frm_Start = StartProgram()
        Try
            ' A semi-final of one heat before the final.
            Dim oss As frm_OSS = ScoredSheets(f, 4, setUp:=Sub()
                                                                ' Part 4 becomes a semi-final of one heat, four
                                                                ' lines and five races named like part 3. Because
                                                                ' part 4 comes after the sessions, it gets the fixed
                                                                ' four-unit draw.
                                                                Comp.NumSemiFinals = 1 : Comp.NumHeats(4) = 1 : Comp.NumLines(4, 1) = 4 : Comp.NumRaces(4) = 5
                                                                For r As Integer = 1 To 5 : Comp.RaceName(4, r) = Comp.RaceName(3, r) : Next
                                                            End Sub)
            Dim msgs = WithDialogs(Sub()
                                       oss.btn_PrintSemiFinal.PerformClick()
                                       oss.btn_PrintPSSSemiFinalsOnly.PerformClick()
                                       oss.btn_PrintAddInfoSemiFinals.PerformClick()
                                   End Sub)
            Assert.Equal(4, msgs.Count)
            ' The semi-final uses the same draw and scoring as a final, so it gives the same
            ' totals 21, 20, 14 and 5.
            Assert.Equal({"Team Total", "1) Germany 21", "2) Wales 20", "3) France 14", "4) Norway 5"}, PdfLines("Results SemiFinals").Take(5))
            Assert.Equal({"Semi-Final 1", "Germany", "Norway", "Score Sheets SemiFinals"}, PdfLines("Score Sheets SemiFinals").Intersect({"Semi-Final 1", "Germany", "Norway", "Score Sheets SemiFinals"}))
            Assert.Equal({"Semi-Final 1", "Germany Riding Colours: GER Trainer:"}, PdfLines("Heat Info SemiFinals").Take(2))
        Finally
            f.Close()
        End Try
    End Sub

    Private Shared Function ImageCount(name As String) As Integer
        ' pdfimages -list prints two header lines, then one row per image whose third column is
        ' the type. Only rows of type "image" are counted, so masks are left out.
        Return Run("pdfimages", "-list """ & spFullPrintFolderName & name & ".pdf""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(2).Where(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(2) = "image").Count()
    End Function

End Class
