Imports ZalvaRel.M12

''' <summary>The score sheets send their results to the results server over FTP (issue: results to the results server).</summary>
<Collection("UI")>
Public Class OssUploadTests

    ''' <summary>
    ''' Folder the server process from StartStandIn runs on; Uploaded reads sent files back from
    ''' below it, and tests delete its Results subfolder to show that nothing was sent.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ZalvaRelFtpOss")

    ''' <summary>Starts the program (its start-up workers done), opens the test competition and its score sheets.</summary>
    Private Shared Function OpenScoreSheets(ByRef f As frm_Start) As frm_OSS
        Dim main As frm_Start = Nothing
        ' The start-up dialogs are answered with No, and the wait for both start-up workers keeps
        ' any dialog they raise inside this call rather than in a later step's messages.
        WithDialogs(Sub()
                        main = StartProgram()
                        WaitFor(Function() Not main.bgw_DownloadUpdateOfficialRaces.IsBusy AndAlso Not main.bgw_DownloadNewestVersion.IsBusy)
                    End Sub, DialogResult.No)
        ' Because f is ByRef, the caller holds the main form before OpenTestComp runs, so the
        ' caller's Finally can close it even if a later step throws.
        f = main
        OpenTestComp(f)
        Return OssTests.OpenScoreSheets(f)
    End Function

    ''' <summary>Turns on the score-sheet switches whose captions start so, through the switches dialog.</summary>
    Private Shared Function SwitchOn(oss As frm_OSS, ParamArray captions As String()) As List(Of String)
        ' The messages shown while the switches dialog is open and closed come back as the list.
        Return WithDialogs(Sub()
                               oss.btn_OssSwitches.PerformClick()
                               ' Waits for the first live-stream worker, so LiveStream1.txt is
                               ' already on the server when SwitchOn returns, as the live-stream
                               ' test expects.
                               WaitFor(Function() Not oss.bgw_UploadLiveStream1.IsBusy)
                           End Sub,
                           handler:=Function(d)
                                        ' Other dialogs are left untouched; both branches return
                                        ' False.
                                        If TypeOf d IsNot frm_OSSswitches Then Return False
                                        ' A caption is matched as a prefix, so "Test mode" ticks
                                        ' the box whose full text starts with it; boxes matching
                                        ' no caption keep their state.
                                        For Each c In AllControls(d).OfType(Of CheckBox).Where(Function(x) captions.Any(Function(t) x.Text.StartsWith(t)))
                                            c.Checked = True
                                        Next
                                        Return False
                                    End Function)
    End Function

    ''' <summary>Clicks a button of the heat shown (Test mode's "Fill 1 Race", "Fill All Races") and lets the uploads finish.</summary>
    Private Shared Function Click(oss As frm_OSS, b As Button) As List(Of String)
        Return WithDialogs(Sub()
                               b.PerformClick()
                               ' Waits for all three upload workers, so the files and messages
                               ' from this click are complete before the assertions.
                               WaitFor(Function() {oss.bgw_UploadLastRace, oss.bgw_UpdateWideScreen, oss.bgw_UpdateDetailedResults}.All(Function(w) Not w.IsBusy))
                           End Sub)
    End Function

    Private Shared Function HeatButton(oss As frm_OSS, text As String) As Button
        ' First throws when no visible button has this text, failing the test at the click.
        Return AllControls(oss).OfType(Of Button).First(Function(b) b.Visible AndAlso b.Text = text)
    End Function

    ''' <summary>The lines of a file in the competition's folder on the stand-in (Results/country/ID), Nothing when it is not there.</summary>
    Private Shared Function Uploaded(name As String) As String()
        ' The country part comes from the current Windows region's two-letter code.
        Dim p As String = Path.Combine(Root, "Results", Globalization.RegionInfo.CurrentRegion.TwoLetterISORegionName, Comp.ID, name)
        ' Splitting on CRLF with None keeps empty items, so a file that ends in CRLF yields a
        ' final "", which is why expected arrays end with "".
        Return If(File.Exists(p), File.ReadAllText(p).Split({vbCrLf}, StringSplitOptions.None), Nothing)
    End Function

    ''' <summary>
    ''' Heat 1 by position: four teams, then each race's points per line (4, 3, 2, 1), totals (5 × 4
    ''' = 20 down to 5 × 1 = 5), then positions 1 to 4.
    ''' </summary>
    Private Shared ReadOnly Heat1Closed As String() = {"Finland", "Denmark", "Sweden", "Norway", "4", "3", "2", "1", "4", "3", "2", "1", "4", "3", "2", "1",
                                                       "4", "3", "2", "1", "4", "3", "2", "1", "20", "15", "10", "5", "1", "2", "3", "4"}

    ''' <summary>True when whole appears in lines as one run of lines.</summary>
    Private Shared Function HasRun(lines As String(), whole As String()) As Boolean
        ' Joins both sides with LF and searches for a substring, e.g. {"a","b","c"} holds
        ' {"b","c"} because "a b c" joined contains "b c" joined.
        Return String.Join(vbLf, lines).Contains(String.Join(vbLf, whole))
    End Function

    <Fact>
    Public Sub Upload_AfterFirstSession_SendsCompInfoAndSummaryResults()
        ' The server starts before the program, so every upload in the test has a target; Finally
        ' stops it.
        Dim server As Process = StartStandIn(Root)
        Dim f As frm_Start = Nothing
        Try
            Dim oss As frm_OSS = OpenScoreSheets(f)
            SwitchOn(oss, "Test mode")
            ' Fills and closes both heats of session 1, closing the session, so its summary ranks
            ' its units by points.
            For h = 1 To 2
                Click(oss, HeatButton(oss, "Fill All Races"))
                Click(oss, oss.btn_CloseHeat)
            Next
            Dim msgs = Click(oss, oss.btn_Upload)
            Assert.Contains(msgs, Function(m) m.StartsWith("Upload Session Summary"))
            Assert.Equal({"1", "4.6.0", Comp.ID, "Test Cup", "Oslo", "14 Dec 2026", "Team", GP_Country, "2", "0", "1", ""}, Uploaded("CompInfo.txt"))
            ' Session 1 is closed, its units ranked by points; session 2 and the final are not.
            Assert.True(HasRun(Uploaded("SumRes.txt"), {"GT", "True", "False", "False", "Finland", "20", "Denmark", "15", "Wales", "14", "Ireland", "13",
                                                        "France", "12", "Germany", "11", "Sweden", "10", "Norway", "5", ""}))
            ' The uploaded PDF must be byte for byte the local printout.
            Assert.Equal(File.ReadAllBytes(spFullPrintFolderName & "Summary Results.pdf"),
                         File.ReadAllBytes(Path.Combine(Root, "Results", GP_Country, Comp.ID, "Summary Results.pdf")))
        Finally
            StopStandIn(server)
            ' f stays Nothing if starting the program failed.
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TestUpload_SendsDetailedResults_ButNotWithoutCountry()
        Dim server As Process = StartStandIn(Root)
        Dim f As frm_Start = Nothing
        Try
            Dim oss As frm_OSS = OpenScoreSheets(f)
            ' With the server up, a test upload shows no dialog.
            Assert.Empty(Click(oss, oss.btn_TestUpload))
            Dim detailed = Uploaded("DetailedResults.txt")
            Assert.True(HasRun(detailed, {"Session 1", "Heat 1", "Sack Race", "Hurdle Race", "Mug Race", "Pyramid Race", "Bending", "Totals", "Pos.",
                                          "Norway", "Sweden", "Denmark", "Finland"}))
            ' As the last item is text and not "", the file ends without a CRLF.
            Assert.Equal("Tie-Break info not uploaded for this version/release", detailed.Last())
            Assert.NotNull(Uploaded("CompInfo.txt"))
            ' Without an area/country the upload stops and says so.
            Directory.Delete(Path.Combine(Root, "Results"), True)
            GP_Country = ""
            Assert.Contains(Click(oss, oss.btn_TestUpload), Function(m) m.Contains("Area/Country is not set."))
            Assert.False(Directory.Exists(Path.Combine(Root, "Results")))
        Finally
            StopStandIn(server)
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AutoUpload_ClosedHeat_SendsLastHeatAndDetailedResults()
        Dim server As Process = StartStandIn(Root)
        Dim f As frm_Start = Nothing
        Try
            Dim oss As frm_OSS = OpenScoreSheets(f)
            SwitchOn(oss, "Test mode", "Upload the current heat")
            ' Five single fills complete the five races of heat 1 one at a time.
            For r = 1 To 5
                Click(oss, HeatButton(oss, "Fill 1 Race"))
            Next
            Click(oss, oss.btn_CloseHeat)
            Assert.Equal(HeatStatus.Closed, Comp.OssHS(1, 1))
            Dim races As String() = {"Sack Race", "Hurdle Race", "Mug Race", "Pyramid Race", "Bending"}
            ' After the header items and a blank item come the race names, the headings, the
            ' closed heat and the "" from the final CRLF.
            Assert.Equal({"452", "4", "Session 1, Heat 1", "8", ""}.Concat(races).Concat({"Totals", "Pos."}).Concat(Heat1Closed).Concat({""}),
                         Uploaded("LastHeat.txt"))
            Assert.True(HasRun(Uploaded("DetailedResults.txt"), {"Session 1", "Heat 1"}.Concat(races).Concat({"Totals", "Pos."}).Concat(Heat1Closed).ToArray()))
        Finally
            StopStandIn(server)
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AssistLiveStream_SendsLiveStreamFilesAndWideScreenStatus()
        Dim server As Process = StartStandIn(Root)
        Dim f As frm_Start = Nothing
        Try
            Dim oss As frm_OSS = OpenScoreSheets(f)
            SwitchOn(oss, "Test mode", "Upload the current heat", "Assist live stream")
            ' Type, sessions, heats a session, races a heat, lines a heat, ... then each line's unit, colour, trainer, riders and ponies.
            Dim live1 = Uploaded("LiveStream1.txt")
            ' Only the first 16 items are compared; the per-line data follows.
            Assert.Equal({"4.6.0", "Team", "3", "2", "2", "1", "5", "5", "5", "5", "5", "4", "4", "4", "4", "4"}, live1.Take(16))
            Assert.True(HasRun(live1, {"Norway", "NOR", "", "Norway Rider 1", "Norway Pony 1"}))
            Const Updated As String = "Wide Screen update status...: WideScreen successfully updated with new status...."
            ' Each fill raises exactly one message, the wide-screen status, and WideScreen.txt
            ' then holds "1".
            Assert.Equal({Updated}, Click(oss, HeatButton(oss, "Fill 1 Race")))
            Assert.Equal({"1"}, Uploaded("WideScreen.txt"))
            ' Session, heat, races, lines, PP, CF, GT, the race states, then the heat by position.
            Dim live2 = Uploaded("LiveStream2.txt")
            ' Only the head of Part 1 is compared; Part 2 is checked as a run.
            Assert.Equal({"4.6.0", "Part 1 **********", "1", "1", "5", "4", "False", "False", "False"}, live2.Take(9))
            Assert.True(HasRun(live2, {"Part 2 **********", "Sack Race", "Hurdle Race", "Mug Race", "Pyramid Race", "Bending", "Finland", "Denmark", "Sweden", "Norway", "4", "3", "2", "1"}))
            Click(oss, HeatButton(oss, "Fill All Races"))
            ' After the heat closes, WideScreen.txt holds "0".
            Assert.Equal({Updated}, Click(oss, oss.btn_CloseHeat))
            Assert.Equal({"0"}, Uploaded("WideScreen.txt"))
        Finally
            StopStandIn(server)
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StandInStopped_ScoreSheetsGoOn_AndSaySoWhereTheCallersDo()
        ' Root is deleted and no server is started, so every upload fails and no Results folder
        ' can appear.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Dim f As frm_Start = Nothing
        Dim server As Process = Nothing
        Try
            Dim oss As frm_OSS = OpenScoreSheets(f)
            ' Only SwitchOn's first message is allowed; any later message fails the test.
            Assert.Empty(SwitchOn(oss, "Test mode", "Upload the current heat", "Assist live stream").Skip(1))
            Const NotUpdated As String = "Wide Screen update status...: It is currently not possible to connect to the web. WideScreen was not updated with the latest status!"
            For h = 1 To 2
                ' Each fill and each close gives only the not-updated message, and the heat still
                ' closes.
                Assert.Equal({NotUpdated}, Click(oss, HeatButton(oss, "Fill All Races")))
                Assert.Equal({NotUpdated}, Click(oss, oss.btn_CloseHeat))
                Assert.Equal(HeatStatus.Closed, Comp.OssHS(1, h))
            Next
            ' A failed test upload shows no message, unlike the full upload below.
            Assert.Empty(Click(oss, oss.btn_TestUpload))
            Dim msgs = Click(oss, oss.btn_Upload)
            Assert.Contains(msgs, Function(m) m.Contains("The upload to the results server failed: "))
            Assert.False(Directory.Exists(Path.Combine(Root, "Results")))
            ' The failed uploads did not count as the competition's first: with the server back, its info goes up too.
            server = StartStandIn(Root)
            Click(oss, oss.btn_TestUpload)
            ' CompInfo.txt is sent now, so the earlier failures were not taken as the first
            ' upload.
            Assert.NotNull(Uploaded("CompInfo.txt"))
        Finally
            If server IsNot Nothing Then StopStandIn(server)
            If f IsNot Nothing Then f.Close()
        End Try
    End Sub

End Class
