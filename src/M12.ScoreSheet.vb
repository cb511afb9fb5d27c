''' <summary>
''' Global values of the score sheet form (frm_OSS): its colours, layout, predefined hat colours
''' and test switches.
''' </summary>
Partial Public Module M12

    'Score sheet colours: buttons, entry boxes (Input), sum boxes (Sum) and the data panel
    'for a heat that is not opened yet (Start), open or closed
    Public ColorButtonPanelViewed As Color = Color.LightGreen
    Public ColorInputBoxStart As Color = Color.Gainsboro
    Public ColorSumBoxStart As Color = Color.LightGray
    Public ColorSumBoxOpen As Color = Color.LightYellow
    Public ColorSumBoxClosed As Color = Color.Gainsboro
    Public ColorPanelStart As Color = Color.WhiteSmoke
    Public ColorPanelOpen As Color = Color.Honeydew

    'Layout of the form panels (pixels) and their colours
    Public spPanelDataMargin As Integer = 5
    Public spFormDataHeaderBackColour As Color = Color.LightSteelBlue
    Public spFormDataDataBackColour As Color = Color.WhiteSmoke
    'Counts the panel layouts per form number while tpAutoTest runs
    Public spFormPanelsResetCounter(sp_TotNumFormsInSlot) As Integer

    'First heat and first line number of a session
    Public spFirstHeat As Integer = 1
    Public spFirstLine As Integer = 1

    'True after the user chose not to see the save confirmation again
    Public spDisSaveMsg1 As Boolean

    'Predefined hat colour sequence, line 1 to 13 (index 0 unused): the default hat colours of
    'the lines of a heat
    Public spPreDefHatColSeqName() As String = {"", "Red", "Blue", "Yellow", "Green", "White", "Black", "Orange",
                                                "Purple", "Pink", "Light Blue", "Light Green", "Brown", "Grey"}
    Public spPreDefHatColSeqShortCode() As String = {"", "R", "B", "Y", "G", "W", "BK", "O", "P", "PK", "LB", "LG", "BR", "GR"}
    Public spPreDefHatColSeqColour() As Color = {Color.Empty, Color.Red, Color.Blue, Color.Yellow, Color.Green, Color.White,
                                                 Color.Black, Color.Orange, Color.Purple, Color.HotPink, Color.LightBlue,
                                                 Color.LightGreen, Color.SaddleBrown, Color.Gray}

    ''' <summary>
    ''' Program version as text, e.g. "4.6.0", the first line of the web result files.
    ''' </summary>
    Public ReadOnly Property sp_thisGP_VersionReleaseFix As String
        Get
            Return sp_thisGP_Version & "." & sp_thisGP_Release & "." & sp_thisGP_Fix
        End Get
    End Property

    'Windows message that turns redrawing of a window off (wParam 0) or on
    Public Const WM_SETREDRAW As Integer = &HB

    'Score sheet test and development switches
    Public UseNewVersion3PrintFormat As Boolean = False
    Public tp_FormsTestOSS As Boolean = False
    Public tp_OSSTestMode As Boolean = False
    Public tp_PrintCountBackInfo As Boolean = False
    Public tp_SplitPointTesting As Boolean = False
    Public tpTB0 As Boolean = False
    Public tpAutoTestNumber As String = ""

End Module
