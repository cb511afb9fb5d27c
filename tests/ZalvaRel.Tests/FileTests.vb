Imports ZalvaRel.M12

''' <summary>The File menu's competition jobs on real files (issue: competition files).</summary>
<Collection("UI")>
Public Class FileTests

    ''' <summary>
    ''' This is the same Data, Prod and Competitions path that frm_Start builds from the startup
    ''' folder, so the tests look where the program writes.
    ''' </summary>
    Private ReadOnly Comps As String = Path.Combine(Application.StartupPath, "Data", "Prod", "Competitions")
    ''' <summary>
    ''' This ID is 21 characters long: 4 for the prefix and 17 digits. That is exactly the length
    ''' xFindCompFileName compares at the start of each file name.
    ''' </summary>
    Private Const TestCompID As String = "Comp20261214120000000"

    <Fact>
    Public Sub CreateNewCompetition_OpensCompetitionForm_AndMenuFollows()
        Dim f As frm_Start = StartProgram(False)
        Try
            f.tsmi_FileCreateNewComp.PerformClick()
            Pump()
            Assert.IsType(Of frm_Comp)(Frm(1, 1))
            Assert.Same(Frm(1, 1), f.ActiveMdiChild)
            Assert.Equal("New Competition", Frm(1, 1).Text)
            ' M1 needs only Frm(1, 1) to exist. M2 also needs form 1 to be saved with its
            ' mandatory data, which a new competition does not have yet.
            Assert.True(f.tsmi_M1.Enabled)
            Assert.False(f.M2.Enabled)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OpenCompetition_ShowsIt_PutsItOnTopOfLastUsed_AndLastUsedItemReopensIt()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Assert.Equal("Test Cup, Oslo, 14 Dec 2026", Frm(1, 1).Text)
            Assert.Equal("Norway", Comp.UnitName(Comp.Draw(1, 1, 1)))
            ' LUCs(0) is the top entry of the last-used list. The test checks it both in memory
            ' and in the saved list file.
            Assert.Equal(TestCompID, LUCs(0).CompID)
            Assert.Contains(TestCompID, File.ReadAllText(Path.Combine(Application.StartupPath, "Data", "Prod", "LastUsedComps.dat")))
            f.tsmi_FileCloseComp.PerformClick()
            ' With the competition closed, Frm(1, 1) is cleared, and M1 follows it by being
            ' disabled.
            Assert.Null(Frm(1, 1))
            Assert.False(f.tsmi_M1.Enabled)
            ' The item named "0" is the top last-used entry, the one just opened. Clicking it
            ' reopens the competition from its file.
            f.M0.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Name = "0").PerformClick()
            Pump()
            Assert.Equal("Test Cup", Comp.Name)
            Assert.IsType(Of frm_Comp)(Frm(1, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LastUsedItem_OfDeletedCompetition_ShowsMessage_AndOpensNothing()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            f.tsmi_FileCloseComp.PerformClick()
            ' The file is removed while its entry stays in the last-used list. The reopen must
            ' then give xFindCompFileName's not-found message and open no form.
            File.Delete(Path.Combine(Comps, TestCompFile))
            Dim msgs = WithDialogs(Sub() f.M0.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Name = "0").PerformClick())
            Assert.Contains(msgs, Function(m) m.Contains("Could not find Competition with CompID = " & TestCompID))
            Assert.Null(Frm(1, 1))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CompetitionFile_WrittenAndReadBack_IsTheSame()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            ' Round trip: the competition is written, read back into CC(1) and written again. The
            ' second copy must match the original test file exactly, so reading and writing lose
            ' nothing.
            WriteCompFile("Copy.dat")
            Dim success As Boolean
            xReadCompFile("Copy.dat", CC(1), success)
            Assert.True(success)
            WriteCompFile("Copy2.dat")
            Assert.Equal(File.ReadAllText(Path.Combine(TestData, TestCompFile)), File.ReadAllText(Path.Combine(Comps, "Copy2.dat")))
            ' A file with a first line but nonsense after it must make the read report failure
            ' with exactly one message.
            File.WriteAllText(Path.Combine(Comps, "Bad.dat"), "460" & vbCrLf & "Nonsense")
            Dim msgs = WithDialogs(Sub() xReadCompFile("Bad.dat", CC(1), success))
            Assert.False(success)
            Assert.Single(msgs)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ExportThenImport_CopyOutAndIn_AskingBeforeOverwriting()
        Dim f As frm_Start = StartProgram()
        Dim outDir As String = Path.Combine(Application.StartupPath, "Exported")
        ' The export folder is recreated empty, so the first export has no file to overwrite. The
        ' second export into the same folder must then ask about the existing file.
        If Directory.Exists(outDir) Then Directory.Delete(outDir, True)
        Directory.CreateDirectory(outDir)
        Try
            OpenTestComp(f)
            Dim chooseFolder = Function(d As Form)
                                   ' The handler puts the export folder into the folder dialog
                                   ' before the export goes on.
                                   f.fbd_ExportComp.SelectedPath = outDir
                                   Return False
                               End Function
            Dim msgs = WithDialogs(Sub() f.ExportCompetitionToolStripMenuItem.PerformClick(), handler:=chooseFolder)
            Assert.True(File.Exists(Path.Combine(outDir, TestCompFile)), String.Join("|", msgs))
            msgs = WithDialogs(Sub() f.ExportCompetitionToolStripMenuItem.PerformClick(), handler:=chooseFolder)
            Assert.Contains(msgs, Function(m) m.Contains("already exists"))
            ' The competition is removed from the program's folder, so only the import can bring
            ' it back.
            File.Delete(Path.Combine(Comps, TestCompFile))
            ' Else Mono starts in its last folder (~/.mono/mwf_config), or on its Desktop when that is gone, where Open enters a folder.
            f.ofd_ImportComp.InitialDirectory = outDir
            msgs = WithDialogs(Sub() f.ImportCompetitionToolStripMenuItem.PerformClick(),
                               handler:=Function(d)
                                            Dim open = AllControls(d).OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Open")
                                            If open Is Nothing Then Return False
                                            ' The file dialog's name box is private, so it is
                                            ' reached by reflection. The full path is typed into
                                            ' it, and the dialog's own Open button is pressed.
                                            Dim box = GetType(FileDialog).GetField("fileNameComboBox", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                            CType(box.GetValue(f.ofd_ImportComp), Control).Text = Path.Combine(outDir, TestCompFile)
                                            open.PerformClick()
                                            Return True
                                        End Function)
            Assert.True(File.Exists(Path.Combine(Comps, TestCompFile)), String.Join("|", msgs))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteCompetitions_AndRaceLists_AfterConfirmation()
        Dim f As frm_Start = StartProgram()
        Try
            ' Only the file's presence matters; the assertions check that the folder ends up
            ' empty.
            File.WriteAllText(Path.Combine(spRaceListFolder, "Races_Team_Cust.dat"), "Bending")
            For Each item In {f.tsmi_DeleteComps, f.tsmi_DeleteRaceLists}
                ' Each delete item opens frm_FileMaint. The handler ticks the first entry, presses
                ' Delete and closes the dialog, and the confirmation is answered with OK.
                Dim msgs = WithDialogs(Sub() item.PerformClick(), answer:=DialogResult.OK,
                                       handler:=Function(d)
                                                    If TypeOf d IsNot frm_FileMaint Then Return False
                                                    AllControls(d).OfType(Of CheckedListBox).First().SetItemChecked(0, True)
                                                    AllControls(d).OfType(Of Button).First(Function(b) b.Text = "Delete").PerformClick()
                                                    d.Close()
                                                    Return True
                                                End Function)
                Assert.Contains(msgs, Function(m) m.StartsWith("Delete"))
            Next
            Assert.Empty(Directory.GetFiles(Comps))
            Assert.Empty(Directory.GetFiles(spRaceListFolder))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingMainWindow_ClosesCompetition_AndSavesLogos()
        ' There is no Try block, because closing the window is the action under test. It must
        ' close the competition, clear sp_CompID and write the imported logos file.
        Dim f As frm_Start = StartProgram()
        OpenTestComp(f)
        f.Close()
        Assert.Null(Frm(1, 1))
        Assert.Null(sp_CompID)
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, "Data", "Prod", "ImportedLogos.txt")))
    End Sub

End Class
