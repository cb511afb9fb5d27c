Partial Public Class frm_Start
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        AddHandler M0.DropDownOpening, AddressOf M0_Click
        AddHandler Me.FormClosing, AddressOf frm_Start_FormClosing
        AddHandler tsmi_FileCreateNewComp.Click, AddressOf tsmi_FileCreateNewComp_Click
        AddHandler tsmi_File_OpenComp.Click, AddressOf tsmi_File_OpenComp_Click
        AddHandler tsmi_FileCloseComp.Click, AddressOf tsmi_FileCloseComp_Click
        AddHandler ExportCompetitionToolStripMenuItem.Click, AddressOf ExportCompetitionToolStripMenuItem_Click
        AddHandler ImportCompetitionToolStripMenuItem.Click, AddressOf ImportCompetitionToolStripMenuItem_Click
        AddHandler btn_ExitGamesPro.Click, AddressOf Button1_Click
        AddHandler TestToolStripMenuItem1.Click, AddressOf TestToolStripMenuItem1_Click
        AddHandler FileMaintToolStripMenuItem.Click, AddressOf DeleteCompetitionsToolStripMenuItem_Click
    End Sub

    ''' <summary>
    ''' Makes the data folders under Data\Prod of the program folder, reads the last-used
    ''' competitions and the logos, and checks the competition file names.
    ''' </summary>
    Private Sub frm_Start_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim pSep As Char = IO.Path.DirectorySeparatorChar
        F0 = Me
        ' The PDF prints' fonts resolve under Mono/Linux from now on.
        EnsureFontResolver()

        spDataFolder = Application.StartupPath & pSep & "Data" & pSep & "Prod" & pSep
        spCompFolder = spDataFolder & "Competitions" & pSep
        GP_PrintFolder = spDataFolder & "Print" & pSep
        spDocFolder = spDataFolder & "Documents" & pSep
        spNationalFlagsFolder = spDataFolder & "NationalFlags" & pSep
        spRaceListFolder = spDataFolder & "Races" & pSep
        For Each pFolder As String In {spCompFolder, GP_PrintFolder, spDocFolder, spNationalFlagsFolder, spRaceListFolder}
            IO.Directory.CreateDirectory(pFolder)
        Next
        ' The results server's folder of this area/country: the region whose code the test upload sends.
        GP_Country = Globalization.RegionInfo.CurrentRegion.TwoLetterISORegionName

        DefaultLogos = New LogoFiles(spDataFolder & "DefaultLogos.txt")
        ImportedLogos = New LogoFiles(spDataFolder & "ImportedLogos.txt")
        ReadLastUsedCompFile()
        Create_LUC_MenuItems2("")
        VerifyCompFileNames()
        UpdateMainMenuItems9()
        ' The official race lists come first; their worker then starts the newest-release check.
        bgw_DownloadUpdateOfficialRaces.RunWorkerAsync()
    End Sub

    Friend Sub JoinLUCMenuItem(ByVal item As ToolStripItem)
        AddHandler item.Click, AddressOf Handler_LUCMenuItem_Click
    End Sub

    ''' <summary>
    ''' Keeps sp_ActiveFormNum on the active child (its slot is in AccessibleDescription) and
    ''' frees the slot when that child closes.
    ''' </summary>
    Private Sub frm_Start_MdiChildActivate(sender As Object, e As EventArgs) Handles Me.MdiChildActivate
        If ActiveMdiChild Is Nothing Then
            sp_ActiveFormNum = 0
        Else
            sp_ActiveFormNum = CInt(ActiveMdiChild.AccessibleDescription)
            RemoveHandler ActiveMdiChild.FormClosed, AddressOf Handler_MdiChildClosed
            AddHandler ActiveMdiChild.FormClosed, AddressOf Handler_MdiChildClosed
        End If
        UpdateMainMenuItems9()
    End Sub

    Private Sub Handler_MdiChildClosed(sender As Object, e As FormClosedEventArgs)
        SetThisFormToNothing(CInt(CType(sender, Form).AccessibleDescription))
    End Sub

End Class
