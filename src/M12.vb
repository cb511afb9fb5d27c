''' <summary>
''' Global values of the main window: program version, data folders, the open competition, the
''' MDI form slots, colours and the test switches.
''' </summary>
Partial Public Module M12

    ''' <summary>
    ''' One entry of the last-used competitions list: the ID that opens it and the text the File
    ''' menu shows.
    ''' </summary>
    Public Structure LastUsedComp
        Public CompID As String
        Public DisplayName As String
    End Structure

    'Program version, written as the first line of a competition file ("460")
    Public sp_thisGP_Version As Integer = 4
    Public sp_thisGP_Release As Integer = 6
    Public sp_thisGP_Fix As Integer = 0

    'Main window and dialogs
    Public F0 As frm_Start
    Public F7 As frm_OpnComp

    'MDI child forms: Frm(1, n) holds form n (1 Competition ... 8 Assistant Referees)
    Public Const sp_TotNumFormsInSlot As Integer = 8
    Public Frm(1, sp_TotNumFormsInSlot) As Form
    Public sp_ActiveFormNum As Integer
    Public sp_FormIsSaved(sp_TotNumFormsInSlot) As Boolean
    Public sp_FormHasMandentoryData(1, sp_TotNumFormsInSlot) As Boolean
    Public sp_FormIsLoading(sp_TotNumFormsInSlot) As Boolean
    Public spDumpWhenBroughtToFront As Boolean
    Public spSuppressRebuildOfPanels As Boolean

    'Data folders, set when the main window loads. Each ends with a separator.
    Public spDataFolder As String
    Public spCompFolder As String
    Public GP_PrintFolder As String
    Public spDocFolder As String
    Public spNationalFlagsFolder As String
    Public spRaceListFolder As String

    'The open competition. The file name is ID, name, location and date joined by sp_FileNameSeparator.
    Public Const sp_FileNameSeparator As String = "~"
    Public sp_CompID As String
    Public sp_CompFileName As String
    Public sp_CompDisplayName As String
    Public spFullPrintFolderName As String
    Public sp_CompIsClosing As Boolean
    Public sp_CompNotYetSaved1stTime As Boolean
    Public sp_CompChangesName As Boolean
    Public LUCs As New List(Of LastUsedComp)
    Public DefaultLogos As LogoFiles
    Public ImportedLogos As LogoFiles

    'Setup of a new competition
    Public GP_CompType As String = "Team"
    Public GP_NumSes As Integer = 2
    Public GP_NumSemiFinales As Integer = 0
    Public GP_NumFinales As Integer = 1

    'Printing
    Public spPaperFontName As String = "Arial"
    Public spPaperFontSizeCompName As Single = 36
    Public spPaperFontSizeCompNameReduced As Single

    'Main menu colours
    Public spMenuStripBackColor As Color = SystemColors.MenuBar
    Public spActiveTSMIBackColor As Color = Color.LightSkyBlue

    'Updates from the FTP server
    Public spFtpSite As String = My.Settings.FtpUser
    Public spFtpPwdEncrypted As String = My.Settings.FtpPassword
    Public spFtpPathUploadTest As String = My.Settings.FtpRoot & "UploadTest/"
    Public spFtpPathDownload_FD As String = My.Settings.FtpRoot & "Download/"
    Public AutoUpdateOfImgaRacesInProgress As Boolean

    'Test and development switches
    Public tpAutoTest As Boolean = False
    Public sp_FormsTest As Boolean = False
    Public spDevelopmentPhase As Boolean = False
    Public tpComfirmWhenFormsOpen As Boolean = False
    Public tp_SuppresTestUpload As Boolean = False
    Public tp_UpdatesAvailableTest As Boolean = False

End Module
