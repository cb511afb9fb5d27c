Partial Class frm_OSS
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnl_FormData As Panel
    Friend WithEvents pnl_FormDataInfo As Panel
    Friend WithEvents pnl_OSSActionButtons As Panel
    Friend WithEvents pnl_FormDataButtons As Panel
    Friend WithEvents pnl_FormCtrl As Panel
    Friend WithEvents pnl_FormCtrl2 As Panel
    Friend WithEvents chbox_PosMode As CheckBox
    Friend WithEvents pnl_Buttons As Panel
    Friend WithEvents btn_SortHeat As Button
    Friend WithEvents btn_CloseHeat As Button
    Friend WithEvents btn_TestUpload As Button
    Friend WithEvents btn_ConfHatColor As Button
    Friend WithEvents btn_DeleteAll As Button
    Friend WithEvents btn_WriterHelp As Button
    Friend WithEvents btn_ChangeOSS As Button
    Friend WithEvents pnl_ChBoxes As Panel
    Friend WithEvents chbox_AlwaysCF As CheckBox
    Friend WithEvents chbox_CountBack As CheckBox
    Friend WithEvents chbox_UsePP As CheckBox
    Friend WithEvents chbox_OSSTestMode As CheckBox
    Friend WithEvents chbox_AutoSave As CheckBox
    Friend WithEvents chbox_AutoUploadCurHeat As CheckBox
    Friend WithEvents gbox_PrintPreRes As GroupBox
    Friend WithEvents lbl_PrintSemiFinal As Label
    Friend WithEvents btn_PrintSemiFinal As Button
    Friend WithEvents lbl_PrintFinalsAll As Label
    Friend WithEvents lbl_PrintFinals1 As Label
    Friend WithEvents lbl_PrintSession4 As Label
    Friend WithEvents lbl_PrintSession3 As Label
    Friend WithEvents lbl_PrintSession2 As Label
    Friend WithEvents lbl_PrintSession1 As Label
    Friend WithEvents btn_Upload As Button
    Friend WithEvents btn_PrintSession1 As Button
    Friend WithEvents btn_PrintFinalsAll As Button
    Friend WithEvents btn_PrintSession2 As Button
    Friend WithEvents btn_PrintFinals1 As Button
    Friend WithEvents btn_PrintSession4 As Button
    Friend WithEvents btn_PrintSession3 As Button
    Friend WithEvents gbox_PrintPSS As GroupBox
    Friend WithEvents btn_PrintPSSSemiFinalsOnly As Button
    Friend WithEvents btn_PrintPSSFinalsOnly As Button
    Friend WithEvents gbox_PrintAddHeatInfo As GroupBox
    Friend WithEvents btn_PrintAddInfoSemiFinals As Button
End Class
