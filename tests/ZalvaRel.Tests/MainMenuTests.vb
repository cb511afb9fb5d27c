Imports ZalvaRel.M12

''' <summary>The main window's Help and File items and its start-up workers (issue: menu items and workers).</summary>
<Collection("UI")>
Public Class MainMenuTests

    ''' <summary>
    ''' Text that each help item shows when its document file is absent.
    ''' </summary>
    Private Const NotFound As String = "The document you intended to read was not found."

    <Fact>
    Public Sub HelpDocuments_OpenWhenThere_AndSayNotFoundWhenMissing_AboutShowsVersion()
        Dim f As frm_Start = StartProgram(False)
        Try
            ' With the Documents folder empty, every one of these eight items must report the
            ' document as not found.
            Dim items = {f.tsmi_UserDocWord, f.InstallationToolStripMenuItem, f.NETFrameworkToolStripMenuItem,
                         f.tsmi_UserDocPDF, f.tsmi_InstalPDF, f.tsmi_FrameworkPDF, f.tsmi_README, f.ViewPresentationPDFToolStripMenuItem}
            For Each item In items
                Assert.Contains(WithDialogs(Sub() item.PerformClick()), Function(m) m.Contains(NotFound))
            Next
            ' Only the file needs to exist. After it is written, the PDF and README items must
            ' show no message.
            File.WriteAllText(Path.Combine(spDocFolder, "User Documentation.pdf"), "%PDF-1.4")
            File.WriteAllText(Path.Combine(spDocFolder, "READ ME.rtf"), "{\rtf1}")
            Assert.Empty(WithDialogs(Sub() f.tsmi_UserDocPDF.PerformClick()))
            Assert.Empty(WithDialogs(Sub() f.tsmi_README.PerformClick()))
            Assert.Contains(WithDialogs(Sub() f.AboutGamesProToolStripMenuItem.PerformClick()), Function(m) m.Contains("Version 4.6.0"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BackupThenRestore_BringsBackDeletedCompetition_AndExitEndsProgram()
        Dim f As frm_Start = StartProgram()
        Dim backup As String = Path.Combine(Application.StartupPath, "Backup")
        If Directory.Exists(backup) Then Directory.Delete(backup, True)
        Directory.CreateDirectory(backup)
        ' Backup and restore both take their folder from the same dialog, so one handler serves
        ' both.
        Dim chooseBackup = Function(d As Form)
                               f.fbd_ExportComp.SelectedPath = backup
                               Return False
                           End Function
        WithDialogs(Sub() f.mnu_File_Backup.PerformClick(), handler:=chooseBackup)
        File.Delete(Path.Combine(spCompFolder, TestCompFile))
        Dim msgs = WithDialogs(Sub() f.mnu_File_Restore.PerformClick(), handler:=chooseBackup)
        ' The backup folder started empty, so restoring brings back exactly the one competition
        ' file.
        Assert.Contains(msgs, Function(m) m.Contains("1 competition(s) have been copied"))
        Assert.True(File.Exists(Path.Combine(spCompFolder, TestCompFile)))
        OpenTestComp(f)
        ' Exit must end the program, disposing the main window and closing the open competition.
        f.mnu_File_Exit.PerformClick()
        Assert.True(f.IsDisposed)
        Assert.Null(Frm(1, 1))
    End Sub

    <Fact>
    Public Sub Start_WithFtpStandIn_UploadsTestByte_OffersNewTeamRaces_AndFetchesOfficialLists()
        ' A local server process serves this temporary folder. The program uploads into its
        ' UploadTest folder and fetches race lists from its Download folder.
        Dim root As String = Path.Combine(Path.GetTempPath(), "ZalvaRelFtp")
        Dim server As Process = StartStandIn(root)
        Dim f As frm_Start = Nothing
        Try
            Dim msgs = WithDialogs(Sub()
                                       f = StartProgram(False)
                                       ' The race-list worker starts the newest-version check, so
                                       ' both workers must be idle before anything is checked.
                                       WaitFor(Function() Not f.bgw_DownloadUpdateOfficialRaces.IsBusy AndAlso Not f.bgw_DownloadNewestVersion.IsBusy)
                                   End Sub, DialogResult.No)
            Assert.Contains(msgs, Function(m) m.StartsWith("Official Racelists has been updated") AndAlso m.Contains("Pyramid Race"))
            Dim uploaded = Directory.GetFiles(Path.Combine(root, "UploadTest"), "UT*.txt")
            ' Exactly one upload file must arrive, one byte long.
            Assert.Equal(1L, New FileInfo(uploaded.Single()).Length)
            For Each list In {"Races_Ind_Int.dat", "Races_Pair_Int.dat", "Races_Team_Int.dat"}
                Assert.Equal(File.ReadAllText(Path.Combine(root, "Download", list)), File.ReadAllText(Path.Combine(spRaceListFolder, list)))
            Next
        Finally
            StopStandIn(server)
            If f IsNot Nothing Then f.Close()
        End Try
        ' The second start runs with the server stopped. It must show no message, finish within 15
        ' seconds and leave the update flag cleared.
        Dim started As Date = Now
        Dim noServer = WithDialogs(Sub()
                                       f = StartProgram(False)
                                       WaitFor(Function() Not f.bgw_DownloadUpdateOfficialRaces.IsBusy AndAlso Not f.bgw_DownloadNewestVersion.IsBusy)
                                   End Sub)
        Assert.Empty(noServer)
        Assert.True((Now - started).TotalSeconds < 15)
        Assert.False(AutoUpdateOfImgaRacesInProgress)
        f.Close()
    End Sub

End Class
