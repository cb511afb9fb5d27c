' Menu and background handlers for the start form: they open bundled documents, copy the current
' competition file out to a folder the user picks, copy a picked competition file into the
' competition folder, and enable or disable the interactive race configuration items. Both export
' handlers take spCompFolder plus sp_CompFileName as the source, and both import handlers build
' the destination from spCompFolder and the picked file. Every copy path asks before overwriting.
' A BackgroundWorker DoWork handler uploads a one-byte file under a random name from
' CreateFileName, then downloads a race list over FTP, compares it with the local team race file
' and asks the user about it. Folder paths, FTP values and test flags come from shared settings
' outside this class.
Imports System.IO
Imports System.IO.File
Imports System.Net

Partial Public Class frm_Start
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These three items are switched on and off together by M0_Click, according to
    ''' AutoUpdateOfImgaRacesInProgress.
    ''' </summary>
    Friend WithEvents tsmi_ConfRaceTeamInt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRacePairInt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceIndInt As System.Windows.Forms.ToolStripMenuItem

    Private Sub ViewPresentationPDFToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ViewPresentationPDFToolStripMenuItem.Click
        ' Any exception raised while starting the document, whatever its cause, is shown to the
        ' user as a missing document.
        Try
            StartDocument(spDocFolder & "Presentation.pdf")
        Catch ex As Exception
            MessageBox.Show("The document you intended to read was not found.", "Document not found", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub tsmi_README_Click(sender As System.Object, e As System.EventArgs) Handles tsmi_README.Click
        ' Same pattern as the presentation item: the file name is appended directly to
        ' spDocFolder, and any failure is reported as a missing document.
        Try
            StartDocument(spDocFolder & "READ ME.rtf")
        Catch ex As Exception
            MessageBox.Show("The document you intended to read was not found.", "Document not found", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub

    Private Sub ChooseALanguageToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles tsmi_ChooseLanguage.Click
        ' Makes both language submenus visible; nothing in this class hides them again.
        tsmi_LguComp.Visible = True
        tsmi_LguRaces.Visible = True
    End Sub

    ''' <summary>
    ''' Carries no Handles clause, so it runs only if it is wired up elsewhere; its copy logic
    ''' matches tsmi_M1_Export_Click, which also sets up the folder dialog first.
    ''' </summary>
    Private Sub ExportCompetitionToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Dim sp_Source As String = spCompFolder & sp_CompFileName
        Dim bo_ProceedWithCompExport As Boolean = False
        fbd_ExportComp.Description = "Please select a folder to store the competition in. You may also create a new folder."
        fbd_ExportComp.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        fbd_ExportComp.ShowNewFolderButton = False
        Dim stResult As DialogResult = fbd_ExportComp.ShowDialog()
        If stResult = System.Windows.Forms.DialogResult.OK Then
            Dim sp_Destin As String = fbd_ExportComp.SelectedPath
            ' StrReverse plus Mid(...,1,1) yields the last character of the chosen path; a folder
            ' such as C:\Data gets "\" before the file name, while a drive root such as D:\
            ' already ends in one.
            If Mid(StrReverse(sp_Destin), 1, 1) <> "\" Then
                sp_Destin &= "\" & sp_CompFileName
            Else
                sp_Destin &= sp_CompFileName
            End If
            ' The source is checked first so that a competition file missing from spCompFolder
            ' produces a message instead of an exception from File.Copy.
            If Exists(sp_Source) Then
                ' File.Copy without the overwrite flag throws when the target exists, so the
                ' existing-file case is split off and confirmed before copying with overwrite set
                ' to True.
                If Not Exists(sp_Destin) Then
                    File.Copy(sp_Source, sp_Destin)
                    MsgBox("This Competition has been copied to: " & sp_Destin)
                Else
                    ' Only OK overwrites; Cancel or closing the box leaves the destination file
                    ' untouched and shows no message.
                    If MsgBox("A Competition with that name already exists in this folder. " & _
                              "Press OK to overwrite.", vbOKCancel, "Warning!") = vbOK Then
                        File.Copy(sp_Source, sp_Destin, True)
                        MsgBox("This Competition has been copied to: " & sp_Destin)
                    End If
                End If
            Else
                MsgBox("ERROR: This competition do not exist!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Carries no Handles clause; the same import steps run from tsmi_M1_Import_Click, which menu
    ''' clicks do reach.
    ''' </summary>
    Private Sub ImportCompetitionToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Dim sp_Destin As String = spCompFolder
        Dim bo_ProceedWithCompExport As Boolean = False
        ofd_ImportComp.FileName = ""
        ofd_ImportComp.Title = "hei på deg"
        ' The filter shows only files whose names start with Comp and end in .dat, and Multiselect
        ' is off, so FileName holds exactly one path.
        ofd_ImportComp.Filter = "Competition files|Comp*.dat"
        ofd_ImportComp.ReadOnlyChecked = True
        ofd_ImportComp.Multiselect = False
        Dim stResult As DialogResult = ofd_ImportComp.ShowDialog()

        If stResult = System.Windows.Forms.DialogResult.OK Then
            Dim sp_Source As String = ofd_ImportComp.FileName
            ' The destination is spCompFolder followed by whatever FindFileName returns for the
            ' selected path with False as its second argument.
            sp_Destin &= FindFileName(sp_Source, False)
            If Exists(sp_Source) Then
                If Not Exists(sp_Destin) Then
                    File.Copy(sp_Source, sp_Destin)
                    MsgBox("The competition you selected has been copied to the competition folder. You may open it using File - Open Competition.")
                Else
                    If MsgBox("A Competition with that name already exists in the competition folder. Press OK to overwrite.", _
                              vbOKCancel, "Warning!") = vbOK Then
                        File.Copy(sp_Source, sp_Destin, True)
                        MsgBox("The competition you selected has been copied to the competition folder. You may open it using File - Open Competition.")
                    End If
                End If
            Else
                MsgBox("ERROR: The competition you selected do not exist!")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the handler without a Handles clause, this one sets no description or start folder,
    ''' so the folder dialog opens with whatever settings it already holds.
    ''' </summary>
    Private Sub tsmi_M1_Export_Click(sender As System.Object, e As System.EventArgs) Handles tsmi_M1_Export.Click
        Dim sp_Source As String = spCompFolder & sp_CompFileName
        Dim bo_ProceedWithCompExport As Boolean = False
        Dim stResult As DialogResult = fbd_ExportComp.ShowDialog()
        If stResult = System.Windows.Forms.DialogResult.OK Then
            Dim sp_Destin As String = fbd_ExportComp.SelectedPath
            ' Takes the last character of the chosen folder to decide whether a backslash must be
            ' inserted before the competition file name.
            If Mid(StrReverse(sp_Destin), 1, 1) <> "\" Then
                sp_Destin &= "\" & sp_CompFileName
            Else
                sp_Destin &= sp_CompFileName
            End If
            ' A missing source file leads to the error message and no copy is attempted.
            If Exists(sp_Source) Then
                If Not Exists(sp_Destin) Then
                    File.Copy(sp_Source, sp_Destin)
                    MsgBox("This Competition has been copied to: " & sp_Destin)
                Else
                    ' Declining the prompt ends the handler silently and leaves the existing file
                    ' as it is.
                    If MsgBox("A Competition with that name already exists in this folder. " & _
                              "Press OK to overwrite.", vbOKCancel, "Warning!") = vbOK Then
                        File.Copy(sp_Source, sp_Destin, True)
                        MsgBox("This Competition has been copied to: " & sp_Destin)
                    End If
                End If
            Else
                MsgBox("ERROR: This competition do not exist!")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Resets FileName before showing the dialog so that a path left from an earlier import is not
    ''' preselected.
    ''' </summary>
    Private Sub tsmi_M1_Import_Click(sender As System.Object, e As System.EventArgs) Handles tsmi_M1_Import.Click
        Dim sp_Destin As String = spCompFolder
        Dim bo_ProceedWithCompExport As Boolean = False
        ofd_ImportComp.FileName = ""
        ofd_ImportComp.Title = "hei på deg"
        ofd_ImportComp.Filter = "Competition files|Comp*.dat"
        ofd_ImportComp.ReadOnlyChecked = True
        ofd_ImportComp.Multiselect = False
        Dim stResult As DialogResult = ofd_ImportComp.ShowDialog()

        If stResult = System.Windows.Forms.DialogResult.OK Then
            Dim sp_Source As String = ofd_ImportComp.FileName
            ' Builds the target inside the competition folder from FindFileName's result for the
            ' chosen file.
            sp_Destin &= FindFileName(sp_Source, False)
            If Exists(sp_Source) Then
                If Not Exists(sp_Destin) Then
                    File.Copy(sp_Source, sp_Destin)
                    MsgBox("The competition you selected has been copied to the competition folder. You may open it using File - Open Competition.")
                Else
                    ' An existing file of the same name in the competition folder is replaced only
                    ' after the user presses OK.
                    If MsgBox("A Competition with that name already exists in the competition folder. Press OK to overwrite.", _
                              vbOKCancel, "Warning!") = vbOK Then
                        File.Copy(sp_Source, sp_Destin, True)
                        MsgBox("The competition you selected has been copied to the competition folder. You may open it using File - Open Competition.")
                    End If
                End If
            Else
                MsgBox("ERROR: The competition you selected do not exist!")
            End If
        End If


    End Sub

    Private Sub M0_Click(sender As System.Object, e As System.EventArgs)
        ' While AutoUpdateOfImgaRacesInProgress is True, all three interactive race items are
        ' disabled; otherwise all three are enabled, so the menu state always follows the flag at
        ' click time.
        If AutoUpdateOfImgaRacesInProgress Then
            tsmi_ConfRaceIndInt.Enabled = False
            tsmi_ConfRacePairInt.Enabled = False
            tsmi_ConfRaceTeamInt.Enabled = False
        Else
            tsmi_ConfRaceIndInt.Enabled = True
            tsmi_ConfRacePairInt.Enabled = True
            tsmi_ConfRaceTeamInt.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Fields are not zero-padded: hour 9, minute 5, second 3, day 7, month 3 produce "9:5:3 7/3-"
    ''' followed by the four-digit year, so the string's length varies.
    ''' </summary>
    Private Function CreateNewIniSaveTime() As String
        Dim st_NowTimeString As String
        Dim currentTime As DateTime = Now

        st_NowTimeString = currentTime.Hour & ":" & currentTime.Minute & ":" & currentTime.Second & " " _
                          & currentTime.Day & "/" & currentTime.Month & "-" & currentTime.Year
        Return st_NowTimeString

    End Function

    ''' <summary>
    ''' Runs on the BackgroundWorker's thread. The upload step goes first and swallows its own
    ''' errors, so the race list download is attempted either way.
    ''' </summary>
    Private Sub bgw_DownloadNewestRelease_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_DownloadNewestVersion.DoWork
        Dim bo_LoadNewestReleaseFile As Boolean = True
        Dim st_NewestRelease As String
        Dim ftpStream As Stream

        If Not tp_SuppresTestUpload Then
            ' The current region's two-letter ISO name is turned into a single byte by ISOByte,
            ' and that byte is the whole upload payload.
            Dim st_RegionTwoLetter As Byte = ISOByte(System.Globalization.RegionInfo.CurrentRegion.TwoLetterISORegionName)
            Dim st_FileNametoTest As String = CreateFileName()
            Dim UT_reqFTP As FtpWebRequest
            ' The upload target is spFtpPathUploadTest plus a name such as UT004271.txt from
            ' CreateFileName, so repeated runs rarely hit the same remote file.
            UT_reqFTP = DirectCast(FtpWebRequest.Create(spFtpPathUploadTest & st_FileNametoTest), FtpWebRequest)
            UT_reqFTP.Credentials = New NetworkCredential(spFtpSite, spFtpPwdEncrypted)
            UT_reqFTP.Method = WebRequestMethods.Ftp.UploadFile
            ' The byte is sent in ASCII transfer mode over a passive connection.
            UT_reqFTP.UseBinary = False
            UT_reqFTP.UsePassive = True
            Dim st_dataToUpload As Byte() = New Byte() {st_RegionTwoLetter}
            Try
                ftpStream = UT_reqFTP.GetRequestStream()
                ftpStream.Write(st_dataToUpload, 0, st_dataToUpload.Length)
            Catch ex As Exception
            End Try
            ' Close and Dispose each sit in their own empty Try, so an error from one does not
            ' stop the other or end DoWork.
            Try
                ftpStream.Close()
            Catch ex As Exception
            End Try
            Try
                ftpStream.Dispose()
            Catch ex As Exception
            End Try
        End If

        '**************************************************************************************+
        '*******************************UPDATES in Production *********************************
        '**************************************************************************************+

        Dim st_FtpNewestVersionfileName As String

        '*******************************TEMPORARY SHIFT ***************************************
        If tp_UpdatesAvailableTest Then
            st_FtpNewestVersionfileName = "NewestVersionTest.txt"
        Else
            st_FtpNewestVersionfileName = "NewestVersionProd.txt"
        End If
        ' This assignment runs after the branch above, so the file downloaded is always
        ' NewTeamRaces.txt.
        st_FtpNewestVersionfileName = "NewTeamRaces.txt"
        '*******************************TEMPORARY SHIFT ***************************************

        Dim st_FtpNewestVersionSourcefile As String = spFtpPathDownload_FD & st_FtpNewestVersionfileName

        Dim request As FtpWebRequest = DirectCast(FtpWebRequest.Create(st_FtpNewestVersionSourcefile), FtpWebRequest)
        request.Credentials = New NetworkCredential(spFtpSite, spFtpPwdEncrypted)
        ' KeepAlive False closes the control connection once this single download finishes.
        request.KeepAlive = False
        request.UseBinary = True
        request.Method = WebRequestMethods.Ftp.DownloadFile

        Try
            ' The nested Using blocks dispose the response, stream and reader even if ReadToEnd
            ' throws, and the exception then reaches the Catch below.
            Using ftpResponse As FtpWebResponse = DirectCast(request.GetResponse, FtpWebResponse)
                Using ftpResponsStream As Stream = ftpResponse.GetResponseStream
                    Using reader As New System.IO.StreamReader(ftpResponsStream)
                        st_NewestRelease = reader.ReadToEnd
                        reader.Close()
                    End Using
                End Using
                ftpResponse.Close()
            End Using
        Catch ex As Exception
            ' Any download failure clears the flag, so the race comparison block is skipped; the
            ' message box is shown only while spDevelopmentPhase is set.
            bo_LoadNewestReleaseFile = False
            If spDevelopmentPhase Then
                MsgBox("Errors when downloading info about new updates")
            End If
        End Try

        '#####################################################################################
        '#####################################################################################
        '#####################################################################################
        If bo_LoadNewestReleaseFile Then
            '#####################################################################################
            '#####################################################################################
            '#####################################################################################

            'DOWNLOAD ANY NEW RACES
            Dim sp_ImportPathFileNameTeamRaces As String = spRaceListFolder & "Races_Team_Int.dat"
            Dim sp_ImportPathFileNameTeamEquip As String = IO.Path.Combine(spDataFolder, "Equipment", "Equ_Team_Int.dat")
            ' Splitting on both CR and LF and dropping empty entries removes the blank piece
            ' between them, so "A" CR LF "B" CR LF becomes the two entries A and B.
            Dim stNewRacesArray As String() = st_NewestRelease.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            ' This read is not inside a Try, so a missing local race file ends DoWork with an
            ' exception, which BackgroundWorker hands to its completion event.
            Dim stExistingRacesArray() As String = File.ReadAllLines(sp_ImportPathFileNameTeamRaces)
            Dim al_NewRacelist As New ArrayList
            Dim bo_EquipmentAlreadyExists As Boolean = False
            ' Matching is exact, case-sensitive string equality. A race is new when no existing
            ' line equals it.
            For Each stNewRace As String In stNewRacesArray
                ' The flag is reset for each downloaded line; the inner loop keeps scanning after
                ' a match, which only sets it to True again.
                bo_EquipmentAlreadyExists = False
                For Each stExistingRace As String In stExistingRacesArray
                    If stNewRace = stExistingRace Then
                        bo_EquipmentAlreadyExists = True
                    End If
                Next
                If Not bo_EquipmentAlreadyExists Then al_NewRacelist.Add(stNewRace)
            Next
            Dim st_MsgTitle As String = "Official Racelists has been updated"
            Dim st_MaskedNameString1 As String = ""
            Dim st_MsgText As String
            For Each st_RaceListName As String In stNewRacesArray
                st_MaskedNameString1 &= st_RaceListName & vbCrLf
            Next
            st_MsgText = ("Do you want to add theese races to your official international races?")
            ' Button2 is the default button, so pressing Enter answers No.
            Dim UpdateResultForMasking As DialogResult = MessageBox.Show(st_MaskedNameString1 & vbCrLf & st_MsgText, _
                                        st_MsgTitle, MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If UpdateResultForMasking = System.Windows.Forms.DialogResult.Yes Then

            End If

            '#####################################################################################
            '#####################################################################################
            '#####################################################################################
        End If
        bo_LoadNewestReleaseFile = False

        Dim v As Integer
        Dim r As Integer
        Dim f As Integer

        If bo_LoadNewestReleaseFile Then

            '#####################################################################################
            '#####################################################################################
            '#####################################################################################

            v = Mid(st_NewestRelease, 1, 1)
            r = Mid(st_NewestRelease, 2, 1)
            f = Mid(st_NewestRelease, 3, 1)

            If v > sp_thisGP_Version Then
                Dim newUpdateForm As New frm_Dlg01("Version", st_NewestRelease)
                newUpdateForm.ShowDialog()
            ElseIf v = sp_thisGP_Version And r > sp_thisGP_Release Then
                Dim newUpdateForm As New frm_Dlg01("Release", st_NewestRelease)
                newUpdateForm.ShowDialog()
            ElseIf v = sp_thisGP_Version And r = sp_thisGP_Release And f > sp_thisGP_Fix Then
                Dim newUpdateForm As New frm_Dlg01("Fix", st_NewestRelease)
                newUpdateForm.ShowDialog()
            End If
        End If


        '#####################################################################################
        '#####################################################################################
        '#####################################################################################



    End Sub

    ''' <summary>
    ''' Randomize reseeds from the system timer, so consecutive calls give different sequences of
    ''' numbers.
    ''' </summary>
    Private Function CreateFileName() As String
        Dim st_FileName As String
        Dim in_Length As Integer
        Dim in_MaxNumber As Integer = 999999
        Randomize()
        ' Rnd is below 1, so the product plus 1 lies between 1 and just under 1000000; CInt rounds
        ' to nearest, and a value such as 999999.7 becomes 1000000.
        Dim in_RandomNumber As Integer = CInt(in_MaxNumber * Rnd() + 1)
        ' Clamps that rounded-up value back to 999999 so the number never exceeds six digits.
        If in_RandomNumber > in_MaxNumber Then
            in_RandomNumber = in_MaxNumber
        End If
        in_Length = Len(CStr(in_RandomNumber))
        ' Left-pads with zeros to six digits: 4271 has length 4, Left("000000", 2) gives "00", and
        ' the result is UT004271.txt.
        st_FileName = "UT" & Strings.Left("000000", 6 - in_Length) & CStr(in_RandomNumber) & ".txt"
        Return st_FileName
    End Function

End Class
