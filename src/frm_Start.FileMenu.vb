' Handles the start form's file menu and main menu: it checks the competition files on disk,
' creates, opens and closes the current competition, and shows its child forms. Switching to
' another competition runs CloseComp, then PrepareCompPreActions, then PrepareNewComp or
' PrepareExistingComp, then PrepareCompPostActions, and last OpenCompForm. The methods share state
' held outside this file: the sp_ flags and names of the current competition, Comp, the record
' CC(1), and the form slots Frm(1, 1) to Frm(1, 8). sp_ActiveFormNum ties the Open*Form methods,
' which return early when their slot is already active, to CloseComp, which resets it to 0.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports EPPlus = OfficeOpenXml

Partial Public Class frm_Start
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each competition file, the name, location and date are taken twice, from the file name
    ''' and from the file's content, and an empty side is filled from the other side or from a fixed
    ''' default. A file with an incomplete name is renamed. Its print folder is renamed only if the
    ''' file rename worked. Content with missing fields is rewritten. One summary message follows
    ''' the loop when any file needed a change.
    ''' </summary>
    Private Sub VerifyCompFileNames()
        'Verify that each competition file has a valid name, location and date.
        'Missing values are filled in, the file and its print folder are renamed and the file is updated.

        Dim sCompID, sCompName, sCompLocation, sCompCheckSum, sCompDateString As String
        Dim sFileCompName, sFileCompLocation As String
        Dim sFileInfoMainpart As String, sCompFileDateType As String
        ' Set for any file with a gap in its name or in its content and never reset, so the
        ' summary message appears at most once, after the loop.
        Dim InvalidNameFound As Boolean = False

        Dim CompFiles() As String, temp() As String, FileName As String
        Dim Value As String, n As Integer, NameIsInvalid As Boolean, UpDatedListInfo As Boolean, NameWasChanged As Boolean
        Dim pCompFolder As String
        Dim pCompFolderLength As Integer
        Dim NewFullCompFileName, OldFullCompFileName As String
        ' The program's own format (Comp.SaveComp460x) keeps name, location and date under these labels.
        Dim pLabels() As String = {"Name, Key=N/A, Value=", "Location, Key=N/A, Value=", "Duration, Key=N/A, Value="}
        Dim pLabelLines() As Integer

        'Get the Competitions filenames 
        Try
            ' Every file in the folder is read, whatever its extension; if the folder cannot be
            ' read, the check ends with a message.
            CompFiles = Directory.GetFiles(spCompFolder)
        Catch ex As Exception
            MsgBox("Unable to read any Competitions!")
            Exit Sub
        End Try
        pCompFolderLength = CompFiles.Length
        If pCompFolderLength = 0 Then Exit Sub
        ' The folder is taken from the first found path, so renamed files stay in the folder they
        ' came from.
        pCompFolder = Path.GetDirectoryName(CompFiles(0))

        'Test the contains of each file 
        For n = 0 To pCompFolderLength - 1
            NameIsInvalid = False
            UpDatedListInfo = False
            FileName = Path.GetFileName(CompFiles(n))
            temp = File.ReadAllLines(CompFiles(n))
            ' An empty file is skipped entirely: it is neither renamed nor rewritten.
            If temp.Length <> 0 Then
                ' The values filled here are the ones compared below with the file's content, and
                ' they are the parts the new file name is built from.
                SplitCompFileName2(CompFiles(n), sCompID, sCompName, sCompLocation, sCompDateString)
                ' Strings.Right keeps at most the last 21 characters: a 25-character ID loses its
                ' first 4, and a shorter ID is kept whole.
                sCompID = Strings.Right(sCompID, 21)
                Value = temp(0)
                ' The first line holds the format code. A "460" file whose second line starts with
                ' "FormIsSaved, " is handled as the labelled 460x layout, whose fields sit on
                ' varying lines and are found by label rather than by position.
                If Value = "460" AndAlso temp(1).StartsWith("FormIsSaved, ") Then
                    Value = "460x"
                    ' For each label, this keeps the index of the first line starting with it, so
                    ' pLabelLines(0), (1) and (2) point at the name, location and date lines.
                    pLabelLines = pLabels.Select(Function(l) Array.FindIndex(temp, Function(s) s.StartsWith(l))).ToArray()
                End If
                Select Case Value
                    Case "40", "41", "42"
                        sCompCheckSum = temp(3)
                        sFileCompName = temp(4)
                        sFileCompLocation = temp(5)
                        sCompFileDateType = temp(6)
                    Case "43", "44", "45", "451", "452", "460"
                        sCompCheckSum = temp(4)
                        sFileCompName = temp(5)
                        sFileCompLocation = temp(6)
                        sCompFileDateType = temp(7)
                    Case "460x"
                        ' Mid is 1-based, so starting at the label length plus one returns the
                        ' text after the label. For example, "Name, Key=N/A, Value=Spring Cup" has
                        ' a 21-character label, and Mid from position 22 gives "Spring Cup".
                        sFileCompName = Mid(temp(pLabelLines(0)), pLabels(0).Length + 1)
                        sFileCompLocation = Mid(temp(pLabelLines(1)), pLabels(1).Length + 1)
                        sCompFileDateType = Mid(temp(pLabelLines(2)), pLabels(2).Length + 1)
                    Case Else
                        ' The file is left as it is: no values were read from it.
                        MsgBox("Error! Unknown file format (Sub VerifyCompFileNames)")
                        Continue For
                End Select

                'Test invalid Competition name, Place and/or Date
                If sCompName = "" Or sCompLocation = "" Or sCompDateString = "" Then NameIsInvalid = True : InvalidNameFound = True
                If sFileCompName = "" Or sFileCompLocation = "" Or sCompFileDateType = "" Then UpDatedListInfo = True : InvalidNameFound = True

                'Try to fix invalid Competition name, Place and/or Date
                If sCompName = "" And sFileCompName <> "" Then sCompName = sFileCompName
                If sCompLocation = "" And sFileCompLocation <> "" Then sCompLocation = sFileCompLocation
                If sFileCompName = "" And sCompName <> "" Then sFileCompName = sCompName
                If sFileCompLocation = "" And sCompLocation <> "" Then sFileCompLocation = sCompLocation
                If sCompName = "" And sFileCompName = "" Then sCompName = "Unknown Name" : sFileCompName = "Unknown Name"
                If sCompLocation = "" And sFileCompLocation = "" Then sCompLocation = "Unknown Location" : sFileCompLocation = "Unknown Location"
                ' The date is never copied across: a missing file-name date becomes "20000101",
                ' while a missing content date becomes "Unknown Date".
                If sCompDateString = "" Then sCompDateString = "20000101"
                If sCompFileDateType = "" Then sCompFileDateType = "Unknown Date"

                ' The lines are changed only in memory here. They are written to disk further
                ' down, after any rename, so the write goes to whichever path the file has by
                ' then.
                If NameIsInvalid Or UpDatedListInfo Then
                    'Update the file
                    Select Case Value
                        Case "40", "41", "42"
                            temp(3) = sCompCheckSum
                            temp(4) = sFileCompName
                            temp(5) = sFileCompLocation
                            temp(6) = sCompFileDateType
                        Case "43", "44", "45", "451", "452", "460"
                            temp(4) = sCompCheckSum
                            temp(5) = sFileCompName
                            temp(6) = sFileCompLocation
                            temp(7) = sCompFileDateType
                        Case "460x"
                            temp(pLabelLines(0)) = pLabels(0) & sFileCompName
                            temp(pLabelLines(1)) = pLabels(1) & sFileCompLocation
                            temp(pLabelLines(2)) = pLabels(2) & sCompFileDateType
                        Case Else
                            If tpAutoTest Then
                                MsgBox("Error! Unknown format")
                            End If
                    End Select
                End If

                If NameIsInvalid Then
                    ' The new name is the kept ID followed by name, location and date, joined with
                    ' sp_FileNameSeparator and ending in ".dat". For example, the ID, "Unknown
                    ' Name", the location and "20000101" are joined in that order.
                    sFileInfoMainpart = sCompID & sp_FileNameSeparator & sCompName & sp_FileNameSeparator & sCompLocation _
                                      & sp_FileNameSeparator & sCompDateString & ".dat"
                End If

                'Update the Competition file and Print folder names
                NameWasChanged = False
                NewFullCompFileName = pCompFolder & "\" & sFileInfoMainpart
                OldFullCompFileName = CompFiles(n)

                If NameIsInvalid Then
                    NameWasChanged = False

                    Dim fiA As New FileInfo(OldFullCompFileName)
                    Dim fI As New FileInfo(NewFullCompFileName)

                    ' The rename is tried only when the target name is free and the source still
                    ' exists. Any failure leaves NameWasChanged False and, outside tpAutoTest,
                    ' passes without a message.
                    If Not fI.Exists Then
                        If fiA.Exists Then
                            Try
                                fiA.MoveTo(NewFullCompFileName)
                                NameWasChanged = True
                            Catch ex As Exception
                                If tpAutoTest Then
                                    MsgBox("Rename of file with invalied competition name failed!" & vbCrLf & vbCrLf & ex.Message)
                                End If
                            End Try

                        Else
                            If tpAutoTest Then
                                MsgBox("Old competition file name does not exist!")
                            End If
                        End If
                    Else
                        If tpAutoTest Then
                            MsgBox("New competition file name already exist!")
                        End If
                    End If

                    ' The print folder is named after the file name without its extension,
                    ' appended straight to GP_PrintFolder, so that path must already end with a
                    ' separator.
                    Dim diA As New DirectoryInfo(GP_PrintFolder & Path.GetFileNameWithoutExtension(FileName))
                    Dim di As New DirectoryInfo(GP_PrintFolder & Path.GetFileNameWithoutExtension(sFileInfoMainpart))

                    ' The folder follows only a successful file rename, so a file that kept its
                    ' old name also keeps its old print folder.
                    If NameWasChanged Then
                        If Not di.Exists Then
                            If diA.Exists Then
                                Try
                                    diA.MoveTo(GP_PrintFolder & Path.GetFileNameWithoutExtension(sFileInfoMainpart))
                                Catch ex As Exception
                                    If tpAutoTest Then
                                        MsgBox("Rename of Print Folder with invalied name failed!" & vbCrLf & vbCrLf & ex.Message)
                                    End If
                                End Try

                            Else
                                If tpAutoTest Then
                                    MsgBox("Old Print folder does not exist!")
                                End If
                            End If
                        Else
                            If tpAutoTest Then
                                MsgBox("New Print folder already exist!")
                            End If
                        End If
                    End If
                End If

                ' If the rename worked, the rewrite goes to the new path; otherwise, including
                ' when the name was already complete, it goes to the original path. Lines are
                ' joined with CrLf, and one more CrLf is added after the last line.
                If UpDatedListInfo Then
                    Try
                        If NameIsInvalid Then
                            If NameWasChanged Then
                                File.WriteAllText(NewFullCompFileName, Join(temp, vbCrLf) & vbCrLf)
                            Else
                                File.WriteAllText(OldFullCompFileName, Join(temp, vbCrLf) & vbCrLf)
                            End If
                        Else
                            File.WriteAllText(OldFullCompFileName, Join(temp, vbCrLf) & vbCrLf)
                        End If
                    Catch ex As Exception
                        If tpAutoTest Then
                            MsgBox("Update of file with invalied competition info failed!" & vbCrLf & vbCrLf & ex.Message)
                        End If
                    End Try
                End If

            End If 'If there is an file
        Next 'Check next file

        ' The summary covers all files together and does not say which ones were changed.
        If InvalidNameFound Then
            Dim msg As String, Header As String, InfoSeg1 As String, InfoSeg2 As String, InfoSeg3 As String
            Header = "Competitions with invalid name"
            InfoSeg1 = "Some competitions were found to have invalid name, location or date." & vbCrLf & vbCrLf
            InfoSeg2 = "The invalid or missing information has been replaced with 'Unknown Name', 'Unknown Location' or 'Unknown Date'." & vbCrLf & vbCrLf
            InfoSeg3 = "When any of these competitions is opened, you will from the competition screen have the option to rename the competition by correct the name, location or date and then save the changes." & vbCrLf & vbCrLf
            msg = "The print folder for some of these competitions may no longer be available."
            MsgBox(InfoSeg1 & InfoSeg2 & InfoSeg3 & msg, MsgBoxStyle.Information, Header)
        End If

    End Sub

    Private Sub tsmi_File_DeleteComp_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' The modal maintenance form is created with 1 here and with 2 from the race-list item. It is
    ''' disposed as soon as ShowDialog returns.
    ''' </summary>
    Private Sub DeleteCompetitionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tsmi_DeleteComps.Click
        Dim pTempForm As frm_FileMaint

        pTempForm = New frm_FileMaint(1)
        pTempForm.ShowDialog()
        pTempForm.Dispose()

    End Sub

    Private Sub DeleteRaceListsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tsmi_DeleteRaceLists.Click
        Dim pTempForm As frm_FileMaint
        pTempForm = New frm_FileMaint(2)
        pTempForm.ShowDialog()
        pTempForm.Dispose()
    End Sub

    ''' <summary>
    ''' This only sets tpComfirmWhenFormsOpen; nothing in this file clears it again.
    ''' </summary>
    Private Sub TestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestToolStripMenuItem.Click
        tpComfirmWhenFormsOpen = True
    End Sub

    ''' <summary>
    ''' Same create, show modally, then dispose pattern as the maintenance items.
    ''' </summary>
    Private Sub tsmi_Licence_Click(sender As Object, e As EventArgs) Handles tsmi_Licence.Click
        Dim pTempForm As frm_Licence

        pTempForm = New frm_Licence
        pTempForm.ShowDialog()
        pTempForm.Dispose()
    End Sub

    ''' <summary>
    ''' The open competition is closed before the logos are saved, so CloseComp, including its
    ''' WriteLastUsedCompFile call, runs first. The two-line write of DefaultLogos runs only under
    ''' tpAutoTest.
    ''' </summary>
    Private Sub frm_Start_FormClosing(sender As Object, e As FormClosingEventArgs)
        CloseComp()

        'Upgrade DefaultLogos handling 2014-08-12--------------------------------------------------------------------------------------- 
        If tpAutoTest Then
            Using outputFile As New System.IO.StreamWriter("D:\Temp\a a.txt", False)
                outputFile.WriteLine(DefaultLogos.Left)
                outputFile.WriteLine(DefaultLogos.Right)
            End Using
        End If
        ImportedLogos.SaveToFile()
        'End Upgrade DefaultLogos handling 2014-08-12----------------------------------------------------------------------------------


    End Sub

    Private Sub tsmi_FileCloseComp_Click(sender As Object, e As EventArgs)
        CloseComp()

    End Sub

    ''' <summary>
    ''' The new competition exists only in memory, marked by sp_CompNotYetSaved1stTime.
    ''' Comp.ClearComp460x runs after type and name are set, and the competition form opens last.
    ''' Unlike opening a competition, this does not update the recent-competition menu.
    ''' </summary>
    Private Sub tsmi_FileCreateNewComp_Click(sender As Object, e As EventArgs)
        CloseComp()
        PrepareCompPreActions()
        PrepareNewComp()
        PrepareCompPostActions()
        Comp.ClearComp460x()
        OpenCompForm()
    End Sub

    ''' <summary>
    ''' F7 holds the chooser only while it is shown and is set to Nothing after Dispose. On OK, its
    ''' AccessibleName is passed as the competition ID. The current competition is closed before the
    ''' read, so if the read fails, no competition stays open and no form is shown.
    ''' </summary>
    Private Sub tsmi_File_OpenComp_Click(sender As Object, e As EventArgs)
        Dim r As DialogResult, b As Boolean

        F7 = New frm_OpnComp
        F7.Text = "Open Competition"
        F7.WindowState = FormWindowState.Normal
        r = F7.ShowDialog

        If r = Windows.Forms.DialogResult.OK Then
            CloseComp()
            PrepareCompPreActions()
            PrepareExistingComp(F7.AccessibleName, b)
            If b Then
                PrepareCompPostActions()
                OpenCompForm()
                Create_LUC_MenuItems2("InsertNewEntryAtTop")
                UpdateMainMenuItems9()
                ReSetUserInfo(False, "")
            End If
        End If
        F7.Dispose()
        F7 = Nothing
    End Sub

    ''' <summary>
    ''' Each recent-competition item's Name must be its index in LUCs written as digits, because
    ''' CInt converts it. The rest follows tsmi_File_OpenComp_Click after the dialog.
    ''' </summary>
    Private Sub Handler_LUCMenuItem_Click(sender As Object, e As EventArgs)
        Dim NewCompSelected As Integer, b As Boolean

        NewCompSelected = CInt(CType(sender, ToolStripItem).Name)
        CloseComp()
        PrepareCompPreActions()
        PrepareExistingComp(LUCs(NewCompSelected).CompID, b)
        If b Then
            PrepareCompPostActions()
            OpenCompForm()
            Create_LUC_MenuItems2("InsertNewEntryAtTop")
            UpdateMainMenuItems9()
            ReSetUserInfo(False, "")
        End If

    End Sub

    ''' <summary>
    ''' sp_CompIsClosing is raised before any form closes; in this file only OpenCompForm lowers it
    ''' again. UpdateMainMenuItems9 runs after the reset, so it sees sp_ActiveFormNum at 0 and the
    ''' competition names cleared.
    ''' </summary>
    Private Sub CloseComp()
        sp_CompIsClosing = True
        CloseAllForms()
        Comp.ClearComp460x()
        ResetSystemParameters()
        UpdateMainMenuItems9()
        WriteLastUsedCompFile()
    End Sub
    ''' <summary>
    ''' Each Close sits in its own Try, so an empty slot (calling Close on Nothing throws) or a
    ''' failing form does not stop the remaining closes.
    ''' </summary>
    Private Sub CloseAllForms()
        'Close all forms, but not the WorkerScreen forms
        'Must be in reverse order due to formID being reset when the prior form is closed
        Try
            Frm(1, 8).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 7).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 6).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 5).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 4).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 3).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 2).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
        Try
            Frm(1, 1).Close()
        Catch ex As Exception
            'Ignore errors
        End Try
    End Sub

    Private Sub ResetSystemParameters()
        ' Setting this to 0 makes the next Open*Form call create or show its form instead of
        ' returning early.
        sp_ActiveFormNum = 0
        sp_CompNotYetSaved1stTime = False
        sp_CompChangesName = False
        sp_CompID = Nothing
        sp_CompFileName = Nothing
        sp_CompDisplayName = Nothing
        spFullPrintFolderName = Nothing
        '[Tracking: FontSize changes for printing forms]
        spPaperFontSizeCompNameReduced = 0
        ' ReDim without Preserve gives fresh arrays of default values, indexed 0 to
        ' sp_TotNumFormsInSlot; the mandatory-data array gets two rows, 0 and 1. ReDim CC(1)
        ' likewise drops the old competition record.
        ReDim sp_FormIsSaved(sp_TotNumFormsInSlot)
        ReDim sp_FormHasMandentoryData(1, sp_TotNumFormsInSlot)
        ReDim sp_FormIsLoading(sp_TotNumFormsInSlot)
        ReDim CC(1)
    End Sub

    Private Sub PrepareCompPreActions()
        ' CC(1) gets fresh inner arrays before a competition is loaded or created: NumRaces and
        ' SwapRacesInThisSession get 7 entries (0 to 6), Races and AfinalOnly get 7 by 15, and
        ' TB_Race gets 4.
        ReDim CC(1)
        ReDim CC(1).NumRaces(6)
        ReDim CC(1).Races(6, 14)
        ReDim CC(1).TB_Race(3)
        ReDim CC(1).AfinalOnly(6, 14)
        ReDim CC(1).SwapRacesInThisSession(6)
    End Sub

    Private Sub PrepareNewComp()
        'Create new Comp. But do not save it as a file.
        sp_CompNotYetSaved1stTime = True
        'Use data from the Competition setup screen
        Comp.Type = GP_CompType
        ' NumFinals is set only for 0 or 1 semi-finals; any other count leaves Comp.NumFinals as
        ' it was.
        Comp.NumSessions = GP_NumSes
        Comp.NumSemiFinals = GP_NumSemiFinales
        If GP_NumSemiFinales = 0 Then
            Comp.NumFinals = GP_NumFinales
        ElseIf GP_NumSemiFinales = 1 Then
            Comp.NumFinals = 1
        End If

        Dim sCompName As String, sCompLocation As String, sCompDateString As String
        sCompName = "New Competition"
        sCompLocation = "Place Not Set"
        sCompDateString = "Date Not Set"

        ' The file name uses the same ID, name, location and date layout that VerifyCompFileNames
        ' rebuilds. Here it holds placeholder texts and has no folder and no ".dat" extension.
        sp_CompID = CreateCompID()
        sp_CompFileName = sp_CompID & sp_FileNameSeparator & sCompName & sp_FileNameSeparator & sCompLocation _
         & sp_FileNameSeparator & sCompDateString
        sp_CompDisplayName = sCompName

        Comp.Name = sCompName
        Comp.UseMultiLguPrints = False
        '[Tracking: FontSize changes for printing forms]
        spPaperFontSizeCompNameReduced = 0

    End Sub

    ''' <summary>
    ''' readCompFileSuccess comes straight from xReadCompFile. On failure the method returns with
    ''' sp_CompID and sp_CompFileName already set, but the display name and print folder are not
    ''' updated.
    ''' </summary>
    Private Sub PrepareExistingComp(ByVal compID As String, ByRef readCompFileSuccess As Boolean)
        Dim pTemp As String
        sp_CompNotYetSaved1stTime = False
        sp_CompChangesName = False
        sp_CompID = compID
        sp_CompFileName = xFindCompFileName(sp_CompID)

        Call xReadCompFile(sp_CompFileName, CC(1), readCompFileSuccess)

        ' The rest runs only after a successful read. The reduced paper font size for the name is
        ' kept at no less than 20, and the display name joins name, location and duration with
        ' commas.
        If readCompFileSuccess = False Then Exit Sub
        'Side 1 only, forcing Use of preprinted paper
        Comp.UseMultiLguPrints = False
        '[Tracking: FontSize changes for printing forms]
        spPaperFontSizeCompNameReduced = FontSizeToUse(Comp.Name, spPaperFontName, spPaperFontSizeCompName, _
                                                       True, True, pTemp)

        'FontSizeToUse() is found in Module M4
        If spPaperFontSizeCompNameReduced < 20 Then spPaperFontSizeCompNameReduced = 20
        '[Tracking: End FontSize changes for printing forms]

        sp_CompDisplayName = Comp.Name & ", " & Comp.Location & ", " & Comp.Duration

        ' The folder path ends with a directory separator so file names can be appended directly.
        spFullPrintFolderName = GP_PrintFolder & FindFileName(sp_CompFileName, True) & IO.Path.DirectorySeparatorChar
    End Sub

    Private Sub PrepareCompPostActions()
        ' Comp.Type selects one of three texts; any other type leaves the current text unchanged.
        Select Case Comp.Type
            Case "Ind"
                F0.M3.Text = txtComT031
            Case "Pair"
                F0.M3.Text = txtComT032
            Case "Team"
                F0.M3.Text = txtComT033
        End Select
    End Sub

    ''' <summary>
    ''' Each main-menu item only calls its Open*Form method; the slots 1 to 8 follow the order of
    ''' these handlers.
    ''' </summary>
    Private Sub tsmi_Competition_Click(sender As Object, e As EventArgs) Handles tsmi_M1.Click
        OpenCompForm()
    End Sub
    Private Sub M2_Click(sender As Object, e As EventArgs) Handles M2.Click
        OpenRaceForm()
    End Sub
    Private Sub M3_Click(sender As Object, e As EventArgs) Handles M3.Click
        OpenTPIForm()
    End Sub
    Private Sub M4_Click(sender As Object, e As EventArgs) Handles M4.Click
        OpenDrawForm()
    End Sub
    Private Sub M5_Click(sender As Object, e As EventArgs) Handles M5.Click
        OpenOSSForm()
    End Sub
    Private Sub M6_Signs_Click(sender As Object, e As EventArgs) Handles tsmi_M6_Signs.Click
        OpenLabelForm()
    End Sub
    Private Sub tsmi_M6_AP_Click(sender As Object, e As EventArgs) Handles tsmi_M6_AP.Click
        OpenAPForm()
    End Sub
    Private Sub tsmi_M6_AR_Click(sender As Object, e As EventArgs) Handles tsmi_M6_AR.Click
        OpenARForm()
    End Sub

    ''' <summary>
    ''' id is this form's fixed slot, and returning early when it is already active avoids
    ''' rebuilding. In this file, only this method clears sp_CompIsClosing, so CloseComp's flag
    ''' stays raised until the competition form is shown again.
    ''' </summary>
    Private Sub OpenCompForm()


        Dim id = 1

        '[Tracking: Sub for "Open form" segment]
        If id = sp_ActiveFormNum Then Exit Sub
        sp_CompIsClosing = False
        sp_ActiveFormNum = id

        ' A new form gets its slot number, converted to text, in AccessibleDescription and
        ' AccessibleName. An existing form is brought forward and maximized, with
        ' spSuppressRebuildOfPanels raised first.
        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True 'Used only for Competition Tab
            Frm(1, id) = New frm_Comp
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).AccessibleName = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Same pattern as OpenCompForm for slot 2, but sp_CompIsClosing is left as it is.
    ''' </summary>
    Private Sub OpenRaceForm()

        Dim id = 2
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_Race
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).AccessibleName = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Slot 3. Unlike slots 1 and 2, a new form here gets only AccessibleDescription, not
    ''' AccessibleName.
    ''' </summary>
    Private Sub OpenTPIForm()

        Dim id = 3
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_TPI
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Slot 4, same pattern as OpenTPIForm.
    ''' </summary>
    Private Sub OpenDrawForm()

        Dim id = 4
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_Draw
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Slot 5, same pattern as OpenTPIForm.
    ''' </summary>
    Private Sub OpenOSSForm()

        Dim id = 5
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_OSS
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Slot 6. A new form here is maximized before Show, while the other slots are maximized only
    ''' when an existing form is brought back.
    ''' </summary>
    Private Sub OpenLabelForm()

        Dim id = 6
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_Label
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).WindowState = FormWindowState.Maximized
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub
    ''' <summary>
    ''' Slots 7 and 8 each hold their own frm_Worker instance, so the two menu items show separate
    ''' windows of the same form class.
    ''' </summary>
    Private Sub OpenAPForm()

        Dim id = 7
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_Worker
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' Slot 8, the second frm_Worker instance, following the same pattern as slot 7.
    ''' </summary>
    Private Sub OpenARForm()
        Dim id = 8
        If id = sp_ActiveFormNum Then Exit Sub

        sp_ActiveFormNum = id

        If Frm(1, id) Is Nothing Then
            sp_FormIsLoading(id) = True
            Frm(1, id) = New frm_Worker
            Frm(1, id).MdiParent = F0
            Frm(1, id).AccessibleDescription = id
            Frm(1, id).Show()
        Else
            If tpAutoTest Then spDumpWhenBroughtToFront = True
            spSuppressRebuildOfPanels = True
            Frm(1, id).BringToFront()
            Frm(1, id).WindowState = FormWindowState.Maximized

        End If
    End Sub

End Class
