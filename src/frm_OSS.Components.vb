Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    '----------------
    ' Members of the score sheet grid (CreateOSSPanel, LoadHeat)
    '----------------
    Private components As System.ComponentModel.IContainer
    Private LoadInProgres As Boolean
    ''' <summary>
    ''' Rows and race columns the grid is built for; every heat shown must fit in them.
    ''' </summary>
    Private PreparedOSSLines As Integer
    Private MaxUsedRaces As Integer
    Private NumCtrls As Integer
    Private CtrlInitialVisibleState As Boolean = False
    Private CurrentlyDisplayedTB As Integer
    ''' <summary>
    ''' "Heat" or "TieBreak": what the data panel shows.
    ''' </summary>
    Private DisplayedUnit As String
    Private TranOss As OnlineScoreSheet
    ' Grid layout in pixels: X1/Y1 headings, X2 team column, X3 its width, X4 gap before the races,
    ' X5 entry box width, X6 gap to the sum box, X7 column width, X8 column gap, Y2+Y3+Y4 space
    ' above the first row, Y5 row height, YCL the row being placed.
    Private X2, X3, X5, X6 As Integer
    Private Y2, Y3, Y4, Y5, YCL As Integer

    ''' <summary>
    ''' Unlike the header and panel controls, this label is not created in InitializeComponent, so
    ''' it stays Nothing until other code creates it.
    ''' </summary>
    Private lbl_HeatHeading2 As Label
    ''' <summary>
    ''' These per-row control arrays are declared without bounds, so each is Nothing until assigned,
    ''' and indexing one before then throws.
    ''' </summary>
    Private pnl_TeamID() As Panel
    Private lbl_TeamID() As Label
    Private rbtn_TeamID2() As RadioButton
    Private rbtn_TeamID3() As RadioButton
    Private rbtn_TeamID4() As RadioButton
    Private tbox_TeamID2() As TextBox
    Private tbox_CF() As TextBox

    ''' <summary>
    ''' Disposing components disposes the tooltip it owns, and only on explicit disposal; the panels
    ''' and other child controls are disposed by the base form through its Controls collection.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Creates the fixed controls. Header on top, the control panel (action buttons on the left,
    ''' print boxes, heat buttons and switches on the right, placed by DefinePrintBoxes) and the
    ''' data panel (session buttons and the score sheet, filled by code). ReConfMainPanels2 sizes
    ''' the three main panels.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ttip_CtrlButton = New ToolTip(Me.components)
        Me.bgw_UploadLastRace = New System.ComponentModel.BackgroundWorker
        Me.bgw_UpdateWideScreen = New System.ComponentModel.BackgroundWorker
        Me.bgw_UpdateDetailedResults = New System.ComponentModel.BackgroundWorker
        Me.bgw_UploadLiveStream1 = New System.ComponentModel.BackgroundWorker

        ' Header: competition name, place and date, and the control button
        Me.pnl_FormHeader = New Panel With {.Location = New Point(5, 5), .Size = New Size(1190, 60), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.lbl_CompName = New Label With {.Location = New Point(10, 5), .AutoSize = True, .Font = New Font("Arial", 16, FontStyle.Bold), .Text = "Competition"}
        Me.lbl_CompPlaceDate = New Label With {.Location = New Point(10, 35), .AutoSize = True, .Font = New Font("Arial", 10), .Text = "Place and date"}
        Me.pnl_SaveCloseCtrl = New Panel With {.Location = New Point(890, 10), .Size = New Size(290, 40), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Me.btn_Save = New Button With {.Location = New Point(5, 5), .Size = New Size(90, 28), .Text = "Save"}
        Me.btn_Close = New Button With {.Location = New Point(100, 5), .Size = New Size(90, 28), .Text = "Close"}
        Me.btn_Ctrl = New Button With {.Location = New Point(195, 5), .Size = New Size(90, 28), .Text = "Controls"}
        Me.pnl_SaveCloseCtrl.Controls.AddRange(New Control() {Me.btn_Save, Me.btn_Close, Me.btn_Ctrl})
        Me.pnl_FormHeader.Controls.AddRange(New Control() {Me.lbl_CompName, Me.lbl_CompPlaceDate, Me.pnl_SaveCloseCtrl})

        ' Control panel, left part: actions on the score sheet
        Me.pnl_FormCtrl = New Panel With {.Location = New Point(5, 70), .Size = New Size(1190, 345), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.pnl_OSSActionButtons = New Panel With {.Location = New Point(0, 0), .Size = New Size(200, 345)}
        Me.btn_ConfirmSemiAndFinals = New Button With {.Location = New Point(10, 10), .Size = New Size(180, 28), .Text = "Configure (Semi-)Finals"}
        Me.btn_ConfAddHeatInfo = New Button With {.Location = New Point(10, 42), .Size = New Size(180, 28), .Text = "Heat Times and Arenas"}
        Me.btn_OssSwitches = New Button With {.Location = New Point(10, 74), .Size = New Size(180, 28), .Text = "Score Sheet Switches"}
        Me.btn_ScoreSheetCorrections = New Button With {.Location = New Point(10, 106), .Size = New Size(180, 28), .Text = "Score Sheet Corrections"}
        Me.btn_DeleteAll = New Button With {.Location = New Point(10, 138), .Size = New Size(180, 28), .Text = "Delete All Results"}
        Me.btn_WriterHelp = New Button With {.Location = New Point(10, 170), .Size = New Size(180, 28), .Text = "Writers Help"}
        Me.btn_ForceSave = New Button With {.Location = New Point(10, 202), .Size = New Size(180, 28), .Text = "Force Save"}
        Me.btn_ToggleSums = New Button With {.Location = New Point(10, 234), .Size = New Size(180, 28), .Text = "Hide/Show Race Sums"}
        Me.btn_ChangeOSS = New Button With {.Location = New Point(10, 266), .Size = New Size(180, 28), .Text = "Change Score Sheet", .Visible = False}
        Me.btn_AddFinal = New Button With {.Location = New Point(10, 266), .Size = New Size(180, 28), .Text = "Add Final", .Visible = False}
        Me.btn_GenerateOSS = New Button With {.Location = New Point(10, 266), .Size = New Size(180, 28), .Text = "Generate Score Sheet", .Visible = False}
        Me.btn_TestResetFinals = New Button With {.Location = New Point(10, 266), .Size = New Size(180, 28), .Text = "Reset Finals", .Visible = False}
        Me.gbox_FinaleLines = New GroupBox With {.Location = New Point(10, 266), .Size = New Size(180, 70), .Text = "Final Lines", .Visible = False}
        Me.gbox_SFPopMethod = New GroupBox With {.Location = New Point(10, 266), .Size = New Size(180, 70), .Text = "Semi-Final Population"}
        Me.rbtn_SFSeeding = New RadioButton With {.Location = New Point(10, 20), .AutoSize = True, .Text = "Seeding"}
        Me.rbtn_SFDraw = New RadioButton With {.Location = New Point(10, 43), .AutoSize = True, .Text = "Draw"}
        Me.gbox_SFPopMethod.Controls.AddRange(New Control() {Me.rbtn_SFSeeding, Me.rbtn_SFDraw})
        Me.pnl_OSSActionButtons.Controls.AddRange(New Control() {Me.btn_ConfirmSemiAndFinals, Me.btn_ConfAddHeatInfo, Me.btn_OssSwitches,
            Me.btn_ScoreSheetCorrections, Me.btn_DeleteAll, Me.btn_WriterHelp, Me.btn_ForceSave, Me.btn_ToggleSums, Me.btn_ChangeOSS,
            Me.btn_AddFinal, Me.btn_GenerateOSS, Me.btn_TestResetFinals, Me.gbox_FinaleLines, Me.gbox_SFPopMethod})

        ' Control panel, right part: the print boxes, heat buttons and switches
        Me.pnl_FormCtrl2 = New Panel With {.Location = New Point(210, 0), .Size = New Size(970, 345), .AutoScroll = True, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.gbox_PrintPreRes = New GroupBox With {.Size = New Size(710, 140), .Text = "Print Preliminary Results"}
        Me.lbl_PrintSession1 = New Label With {.AutoSize = True, .Text = "Session 1", .Visible = False}
        Me.lbl_PrintSession2 = New Label With {.AutoSize = True, .Text = "Session 2", .Visible = False}
        Me.lbl_PrintSession3 = New Label With {.AutoSize = True, .Text = "Session 3", .Visible = False}
        Me.lbl_PrintSession4 = New Label With {.AutoSize = True, .Text = "Session 4", .Visible = False}
        Me.lbl_PrintSemiFinal = New Label With {.AutoSize = True, .Text = "Semi-Final", .Visible = False}
        Me.lbl_PrintFinals1 = New Label With {.AutoSize = True, .Text = "Final", .Visible = False}
        Me.lbl_PrintFinalsAll = New Label With {.AutoSize = True, .Text = "All Finals", .Visible = False}
        Me.btn_PrintSession1 = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintSession2 = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintSession3 = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintSession4 = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintSemiFinal = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintFinals1 = New Button With {.Text = "Print", .Visible = False}
        Me.btn_PrintFinalsAll = New Button With {.Text = "Print", .Visible = False}
        Me.btn_Upload = New Button With {.Text = "Upload", .Visible = False}
        Me.gbox_PrintPreRes.Controls.AddRange(New Control() {Me.lbl_PrintSession1, Me.lbl_PrintSession2, Me.lbl_PrintSession3,
            Me.lbl_PrintSession4, Me.lbl_PrintSemiFinal, Me.lbl_PrintFinals1, Me.lbl_PrintFinalsAll, Me.btn_PrintSession1,
            Me.btn_PrintSession2, Me.btn_PrintSession3, Me.btn_PrintSession4, Me.btn_PrintSemiFinal, Me.btn_PrintFinals1,
            Me.btn_PrintFinalsAll, Me.btn_Upload})
        Me.btn_PrintIndividualEndResults = New Button With {.AutoSize = True, .Text = "Print Individual End Results"}
        Me.gbox_PrintPSS = New GroupBox With {.Size = New Size(310, 70), .Text = "Print Score Sheets"}
        Me.btn_PrintPSSAll = New Button With {.Text = "All"}
        Me.btn_PrintPSSSemiFinalsOnly = New Button With {.Text = "Semi-Finals"}
        Me.btn_PrintPSSFinalsOnly = New Button With {.Text = "Finals"}
        Me.gbox_PrintPSS.Controls.AddRange(New Control() {Me.btn_PrintPSSAll, Me.btn_PrintPSSSemiFinalsOnly, Me.btn_PrintPSSFinalsOnly})
        Me.gbox_PrintAllResults = New GroupBox With {.Size = New Size(210, 70), .Text = "Print All Results"}
        Me.btn_PrintAllResultsPDF = New Button With {.Text = "PDF"}
        Me.btn_PrintAllResultsExcel = New Button With {.Text = "Excel"}
        Me.gbox_PrintAllResults.Controls.AddRange(New Control() {Me.btn_PrintAllResultsPDF, Me.btn_PrintAllResultsExcel})
        Me.gbox_PrintAddHeatInfo = New GroupBox With {.Size = New Size(310, 70), .Text = "Print Heat Information"}
        Me.btn_PrintAddInfoSessions = New Button With {.Text = "Sessions"}
        Me.btn_PrintAddInfoSemiFinals = New Button With {.Text = "Semi-Finals"}
        Me.btn_PrintAddInfoFinals = New Button With {.Text = "Finals"}
        Me.gbox_PrintAddHeatInfo.Controls.AddRange(New Control() {Me.btn_PrintAddInfoSessions, Me.btn_PrintAddInfoSemiFinals, Me.btn_PrintAddInfoFinals})

        ' Heat buttons: open, close and sort the heat shown, upload test, hat colours
        Me.pnl_Buttons = New Panel With {.Size = New Size(500, 80)}
        Me.btn_OpenHeat = New Button With {.Height = 28, .Text = "Open this Heat", .Visible = False}
        Me.btn_CloseHeat = New Button With {.Height = 28, .Text = "Close this Heat", .Visible = False}
        Me.btn_SortHeat = New Button With {.Height = 28, .Text = "Sort Heat"}
        Me.btn_TestUpload = New Button With {.Height = 28, .Text = "Test Upload"}
        Me.btn_ConfHatColor = New Button With {.Height = 28, .Text = "Hat Colours"}
        Me.pnl_Buttons.Controls.AddRange(New Control() {Me.btn_OpenHeat, Me.btn_CloseHeat, Me.btn_SortHeat, Me.btn_TestUpload, Me.btn_ConfHatColor})

        ' Switches, three rows; the switches dialog sets them
        Me.pnl_ChBoxes = New Panel With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Me.chbox_TotalsOnly = New CheckBox With {.Location = New Point(0, 0), .AutoSize = True, .Text = "Totals Only"}
        Me.chbox_PosMode = New CheckBox With {.Location = New Point(0, 22), .AutoSize = True, .Text = "Position Mode"}
        Me.chbox_CountBack = New CheckBox With {.Location = New Point(0, 44), .AutoSize = True, .Text = "Count Back"}
        Me.chbox_AutoUploadCurHeat = New CheckBox With {.Location = New Point(170, 0), .AutoSize = True, .Text = "Auto Upload"}
        Me.chbox_AssistLiveStream = New CheckBox With {.Location = New Point(170, 22), .AutoSize = True, .Text = "Assist Live Stream"}
        Me.chbox_OSSTestMode = New CheckBox With {.Location = New Point(170, 44), .AutoSize = True, .Text = "Test Mode"}
        Me.chbox_UsePP = New CheckBox With {.Location = New Point(340, 0), .AutoSize = True, .Text = "Penalty Points"}
        Me.chbox_AutoSave = New CheckBox With {.Location = New Point(340, 22), .AutoSize = True, .Text = "Auto Save", .Visible = False}
        Me.chbox_AlwaysCF = New CheckBox With {.Location = New Point(340, 44), .AutoSize = True, .Text = "Always CF", .Visible = False}
        Me.chbox_LowerFinals = New CheckBox With {.Location = New Point(340, 44), .AutoSize = True, .Text = "Lower Finals", .Visible = False}
        Me.pnl_ChBoxes.Controls.AddRange(New Control() {Me.chbox_TotalsOnly, Me.chbox_PosMode, Me.chbox_CountBack, Me.chbox_AutoUploadCurHeat,
            Me.chbox_AssistLiveStream, Me.chbox_OSSTestMode, Me.chbox_UsePP, Me.chbox_AutoSave, Me.chbox_AlwaysCF, Me.chbox_LowerFinals})
        Me.pnl_FormCtrl2.Controls.AddRange(New Control() {Me.gbox_PrintPreRes, Me.btn_PrintIndividualEndResults, Me.gbox_PrintPSS,
            Me.gbox_PrintAllResults, Me.gbox_PrintAddHeatInfo, Me.pnl_Buttons, Me.pnl_ChBoxes})
        Me.pnl_FormCtrl.Controls.AddRange(New Control() {Me.pnl_OSSActionButtons, Me.pnl_FormCtrl2})

        ' Data panel: session and heat buttons above the score sheet (both filled by code)
        Me.pnl_FormData = New Panel With {.Location = New Point(5, 420), .Size = New Size(1190, 375), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.pnl_FormDataButtons = New Panel With {.Location = New Point(5, 5), .Size = New Size(1180, 60), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.pnl_FormDataInfo = New Panel With {.Location = New Point(5, 70), .Size = New Size(1180, 300), .AutoScroll = True, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        Me.lbl_InvisibelBottomLabel = New Label With {.Size = New Size(1, 1), .Visible = False}
        Me.pnl_FormData.Controls.AddRange(New Control() {Me.pnl_FormDataButtons, Me.pnl_FormDataInfo, Me.lbl_InvisibelBottomLabel})

        Me.ClientSize = New Size(1200, 800)
        Me.Controls.AddRange(New Control() {Me.pnl_FormHeader, Me.pnl_FormCtrl, Me.pnl_FormData})
        Me.KeyPreview = True
        Me.Name = "frm_OSS"
        Me.Text = "Online Score Sheet"
    End Sub

End Class
