Partial Public Class frm_Start
    Inherits System.Windows.Forms.Form

    Private Sub AboutGamesProToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutGamesProToolStripMenuItem.Click
        MsgBox("Version " & sp_thisGP_VersionReleaseFix, MsgBoxStyle.Information, AboutGamesProToolStripMenuItem.Text)
    End Sub

    ''' <summary>
    ''' The hidden "Turn On Form Confirmation" item shows only while Ctrl is held as Help is clicked.
    ''' </summary>
    Private Sub tsmi_M8_Click(sender As Object, e As EventArgs) Handles tsmi_M8.Click
        TestToolStripMenuItem.Visible = (ModifierKeys And Keys.Control) = Keys.Control
    End Sub

    Private Sub tsmi_UserDocWord_Click(sender As Object, e As EventArgs) Handles tsmi_UserDocWord.Click
        OpenDocument("User Documentation.doc")
    End Sub

    Private Sub InstallationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InstallationToolStripMenuItem.Click
        OpenDocument("Installation.doc")
    End Sub

    Private Sub NETFrameworkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NETFrameworkToolStripMenuItem.Click
        OpenDocument("NET Framework.doc")
    End Sub

    Private Sub tsmi_UserDocPDF_Click(sender As Object, e As EventArgs) Handles tsmi_UserDocPDF.Click
        OpenDocument("User Documentation.pdf")
    End Sub

    Private Sub tsmi_InstalPDF_Click(sender As Object, e As EventArgs) Handles tsmi_InstalPDF.Click
        OpenDocument("Installation.pdf")
    End Sub

    Private Sub tsmi_FrameworkPDF_Click(sender As Object, e As EventArgs) Handles tsmi_FrameworkPDF.Click
        OpenDocument("NET Framework.pdf")
    End Sub

    ''' <summary>
    ''' Opens a document of the documents folder; as for READ ME, every failure shows as not found.
    ''' </summary>
    Private Sub OpenDocument(ByVal fileName As String)
        Try
            StartDocument(spDocFolder & fileName)
        Catch ex As Exception
            MessageBox.Show("The document you intended to read was not found.", "Document not found", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Process.Start of a document. Mono starts programs only, so there an existing document goes to xdg-open.
    ''' </summary>
    Private Sub StartDocument(ByVal fullName As String)
        If Environment.OSVersion.Platform = PlatformID.Unix AndAlso IO.File.Exists(fullName) Then
            Process.Start("xdg-open", """" & fullName & """")
        Else
            Process.Start(fullName)
        End If
    End Sub

    Private Sub mnu_File_Backup_Click(sender As Object, e As EventArgs) Handles mnu_File_Backup.Click
        fbd_ExportComp.Description = "Please select a folder to store the backup of all competitions in."
        If fbd_ExportComp.ShowDialog() = DialogResult.OK Then CopyCompFiles(spCompFolder, fbd_ExportComp.SelectedPath)
    End Sub

    Private Sub mnu_File_Restore_Click(sender As Object, e As EventArgs) Handles mnu_File_Restore.Click
        fbd_ExportComp.Description = "Please select the folder that holds the backup of the competitions."
        If fbd_ExportComp.ShowDialog() = DialogResult.OK Then CopyCompFiles(fbd_ExportComp.SelectedPath, spCompFolder)
    End Sub

    ''' <summary>
    ''' Copies the competition files of one folder to another; an existing file is overwritten only after OK.
    ''' </summary>
    Private Sub CopyCompFiles(ByVal sourceFolder As String, ByVal destinFolder As String)
        Dim pCount As Integer
        For Each pSource As String In IO.Directory.GetFiles(sourceFolder, "Comp*.dat")
            Dim pDestin As String = IO.Path.Combine(destinFolder, FindFileName(pSource, False))
            If Not IO.File.Exists(pDestin) OrElse MsgBox("A Competition with the name " & FindFileName(pSource, False) & _
                " already exists in " & destinFolder & ". Press OK to overwrite.", vbOKCancel, "Warning!") = vbOK Then
                IO.File.Copy(pSource, pDestin, True)
                pCount += 1
            End If
        Next
        MsgBox(pCount & " competition(s) have been copied to: " & destinFolder)
    End Sub

    ''' <summary>
    ''' Closing the main window closes the competition (frm_Start_FormClosing) and ends the program.
    ''' </summary>
    Private Sub mnu_File_Exit_Click(sender As Object, e As EventArgs) Handles mnu_File_Exit.Click, ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub tsmi_ConfigureLogos_Click(sender As Object, e As EventArgs) Handles tsmi_ConfigureLogos.Click, tsmi_ConfigureLogos.DropDownOpening
        tsmi_LogosThisCompOnly.Enabled = sp_CompID IsNot Nothing
    End Sub

    Private Sub tsmi_CreateNewPrintLanguage_Click(sender As Object, e As EventArgs) Handles tsmi_CreateNewPrintLanguage.Click
        MsgBox("Print languages are not available in this version.", MsgBoxStyle.Information, "Print Languages")
    End Sub

    ''' <summary>
    ''' Fetches the official international race lists from the results server into the race-list
    ''' folder. A failed download leaves the existing file.
    ''' </summary>
    Private Sub bgw_DownloadUpdateOfficialRaces_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_DownloadUpdateOfficialRaces.DoWork
        AutoUpdateOfImgaRacesInProgress = True
        Try
            Using pClient As New Net.WebClient With {.Credentials = New Net.NetworkCredential(spFtpSite, spFtpPwdEncrypted)}
                For Each pFileName As String In {"Races_Ind_Int.dat", "Races_Pair_Int.dat", "Races_Team_Int.dat"}
                    Try
                        IO.File.WriteAllBytes(spRaceListFolder & pFileName, pClient.DownloadData(spFtpPathDownload_FD & pFileName))
                    Catch ex As Exception
                    End Try
                Next
            End Using
        Finally
            AutoUpdateOfImgaRacesInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' The newest-release check compares with the team race list, so it starts once the official lists are in.
    ''' </summary>
    Private Sub bgw_DownloadUpdateOfficialRaces_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_DownloadUpdateOfficialRaces.RunWorkerCompleted
        bgw_DownloadNewestVersion.RunWorkerAsync()
    End Sub

End Class
