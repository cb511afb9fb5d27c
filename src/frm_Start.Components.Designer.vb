Partial Class frm_Start
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tbox_DoNotUse As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Info0vrf As System.Windows.Forms.Label
    Friend WithEvents lbl_Info6 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info5 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info4 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info3 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info0 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Info1 As System.Windows.Forms.Label
    Friend WithEvents mnst_MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents M0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_FileCreateNewComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_File_OpenComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_FileCloseComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_DeleteFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportCompetitionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportCompetitionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents M0_ConfigureRaces As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndividualsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceIndDom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceIndCust As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceIndPony As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfRaces_Dom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRacePairDom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRacePairCust As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRacePairPony As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfRaces_Int As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceTeamDom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceTeamCust As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ConfRaceTeamPony As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfCols As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfHatColSeq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreDefCols As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultLogosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_LogosThisCompOnly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CinfigureEquipmentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfEquip_Int As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfEquip_Dom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_ConfEquip_Pony As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents M0_GlobalParameters As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpgradeFromV3V4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_ShowPrintedDocuments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForAllCompetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThisCompetitionOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_ExitGamesPro As System.Windows.Forms.Button

End Class
