Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Shown, AddressOf frm_OSS_Shown
        AddHandler Me.Activated, AddressOf frm_OSS_Activated
        AddHandler Me.SizeChanged, AddressOf frm_OSS_SizeChanged
        AddHandler Me.KeyDown, AddressOf Me_KeyDown
        AddHandler Me.FormClosed, AddressOf frm_FormClosed
        AddHandler pnl_FormDataInfo.Scroll, AddressOf frm_SS_Scroll
        AddHandler pnl_FormDataInfo.MouseWheel, AddressOf frm_SS_MouseWheel
        AddHandler lbl_CompName.Click, AddressOf pnl_FormHeader_Click
        AddHandler lbl_CompPlaceDate.Click, AddressOf pnl_FormHeader_Click
        AddHandler btn_ForceSave.Click, Sub() SaveDefaultMandentoryValues()
        ' The entry being typed is taken first. The window has no control box (Shown), so it is
        ' closed with its Close button.
        AddHandler btn_Save.Click, Sub()
                                       RegistrateUserInput()
                                       SaveDefaultMandentoryValues()
                                   End Sub
        AddHandler btn_Close.Click, Sub() Me.Close()
    End Sub

    ''' <summary>
    ''' Prepares what frm_OSS_Shown needs: the grid layout values, the sizes the grid and the
    ''' buttons are built for, the tie-breaks kept in Comp, the captions, the control panel and the
    ''' switches. A competition opened here for the first time is saved at once, so the score sheet
    ''' data goes into the competition file from now on.
    ''' </summary>
    Private Sub frm_OSS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Shown turns redrawing back on once the heat is loaded.
        SendMessage(MyMdiClient.Handle, WM_SETREDRAW, False, 0)

        FirstTimeLoad = Not Comp.FormIsSaved(5)
        InitLocalVarFromPrevForms()

        X1 = 20 : X2 = X1 : X3 = 165 : X4 = 10 : X5 = 20 : X6 = 5 : X7 = X5 + X6 + X5 : X8 = 10
        Y1 = 20 : Y2 = 20 : Y3 = 20 : Y4 = 60 : Y5 = 25 : Z1 = 14 : Z3 = 10
        RaceNamesIndentX = 5 : RaceNamesIndentY = 20
        ColorButtonPanelNotViewed = SystemColors.Control
        ColorInputBoxOpen = Color.White
        ColorInputBoxClosed = Color.Gainsboro
        ColorPanelClosed = Color.MistyRose

        ' On the first load the score sheets take the heats, lines and draw of form 4 and the races of form 2.
        If FirstTimeLoad Then
            For s As Integer = 1 To Comp.LastFinal()
                Comp.OssNumHeats(s) = Comp.NumHeats(s)
                For h As Integer = 1 To Comp.NumHeats(s)
                    Comp.OssNumLines(s, h) = Comp.NumLines(s, h)
                    Comp.OsxNumRaces(s, h) = Comp.NumRaces(s)
                    For l As Integer = 1 To Comp.NumLines(s, h) : Comp.OssDraw(s, h, l) = Comp.Draw(s, h, l) : Next
                    For r As Integer = 1 To Comp.NumRaces(s) : Comp.OsxRaces(s, h, r) = Comp.RaceName(s, r) : Next
                Next
            Next
        End If
        MaxUsedSessions = Comp.TotNumSessions()
        For s As Integer = 1 To Comp.LastFinal()
            MaxUsedHeats = Math.Max(MaxUsedHeats, Comp.OssNumHeats(s))
            For h As Integer = 1 To Comp.OssNumHeats(s)
                MaxUsedLines = Math.Max(MaxUsedLines, Comp.OssNumLines(s, h))
                MaxUsedRaces = Math.Max(MaxUsedRaces, Comp.OsxNumRaces(s, h))
            Next
        Next
        PreparedOSSLines = Math.Max(MaxUsedLines, Comp.MaxNumLines)
        PreparedOSSRaces = Math.Max(MaxUsedRaces, Comp.MaxNumRaces)
        ReDim tbox_RRE_ExecuteCode(PreparedOSSRaces, PreparedOSSLines), tbox_TRRE_ExecuteCode(PreparedOSSLines), tbox_PP_ExecuteCode(PreparedOSSLines)

        ' Index 1 is the tie-break before the semi-finals, 2 the one before the finals.
        ReDim TB_Exists(2), TB_Status(2), TB_NumGroups(2), pnl_TB(2), lbl_TieBreak1(2), lbl_TieBreak2(2), lbl_TB_Status(2), btn_TieBreakPrint(2)
        ReDim TB_NumTPIinGroups(2, 0), TB_GroupDescription(2, 0), TB_StartLowestFinal(2, 0), TB_Processed(2, 0), TB_Pos(2, 0, 0), TB_UnitID(2, 0, 0)
        ClearTranOssArray()

        lbl_CompName.Text = Comp.Name
        lbl_CompPlaceDate.Text = Comp.Location & ", " & Comp.Duration
        ApplyLanguage()
        ReConfigureFormPanels2(True, "Low")
        RePositionOSSPanel()
        DefinePrintBoxes()
        ReSetCtrlButtons()

        gbox_SFPopMethod.Visible = (Comp.NumSemiFinals = 1)
        If Comp.NumSemiFinals = 1 Then
            rbtn_SFSeeding.Checked = (Comp.SFPopMethod = SFPopulationMethod.Seeding)
            rbtn_SFDraw.Checked = (Comp.SFPopMethod = SFPopulationMethod.Draw)
        End If

        ' The switches show the stored state; on the first load they are also saved.
        chbox_TotalsOnly_ExecuteCode = True : chbox_TotalsOnly_Set(Comp.TotalsOnly, True, FirstTimeLoad)
        chbox_PosMode_ExecuteCode = True : chbox_PosMode_Set(Comp.PosMode, True, FirstTimeLoad)
        chbox_CountBack_ExecuteCode = True : chbox_CountBack_Set(Comp.OSSCountBack, True, FirstTimeLoad)
        chbox_AutoUploadCurHeat_ExecuteCode = True : chbox_AutoUploadCurHeat_Set(Comp.OSSAutoUploadMode, True, FirstTimeLoad)
        chbox_AssistLiveStream_ExecuteCode = True : chbox_AssistLiveStream_Set(Comp.AssistLiveStream, True, FirstTimeLoad)
        chbox_OSSTestMode_ExecuteCode = True : chbox_OSSTestMode_Set(Comp.OSSTestMode, True, FirstTimeLoad)

        ' The tie-breaks kept in Comp, the reverse of WriteTB1TB2ToClass, and their panels.
        TB_Exists(1) = Comp.TB1_Exists
        TB_Exists(2) = Comp.TB2_Exists
        For p As Integer = 1 To 2
            If Not TB_Exists(p) Then Continue For
            TB_Status(p) = If(p = 1, Comp.TB1_Status, Comp.TB2_Status)
            TB_NumGroups(p) = If(p = 1, Comp.TB1_NumGroups, Comp.TB2_NumGroups)
            For g As Integer = 1 To TB_NumGroups(p)
                Dim n As Integer = If(p = 1, Comp.TB1_NumTPIinGroups(g), Comp.TB2_NumTPIinGroups(g))
                ReDimPreserveTBArrays(g, n)
                TB_NumTPIinGroups(p, g) = n
                TB_GroupDescription(p, g) = If(p = 1, Comp.TB1_GroupDescription(g), Comp.TB2_GroupDescription(g))
                TB_StartLowestFinal(p, g) = If(p = 1, Comp.TB1_StartLowestFinal(g), Comp.TB2_StartLowestFinal(g))
                TB_Processed(p, g) = If(p = 1, Comp.TB1_Processed(g), Comp.TB2_Processed(g))
                For m As Integer = 1 To n
                    TB_Pos(p, g, m) = If(p = 1, Comp.TB1_Pos(g, m), Comp.TB2_Pos(g, m))
                    TB_UnitID(p, g, m) = If(p = 1, Comp.TB1_UnitID(g, m), Comp.TB2_UnitID(g, m))
                Next
            Next
            BuildTieBreakPanel(p)
        Next
        ' The results of the closed parts, which the prints read, as closing their last heat found them.
        For s As Integer = 1 To Comp.SesPreResCreated
            If Comp.SessionStatus(s) = "Closed" Then FindSessionResults(s)
        Next

        If FirstTimeLoad Then
            DataOK()
            SaveDefaultMandentoryValues()
        End If
        LoadInProgres = True
    End Sub

    ''' <summary>
    ''' Opens the heat shown when it has not been opened yet: its first race opens and the heat
    ''' becomes the one results are entered for. Only one heat or tie-break is open at a time, a
    ''' heat needs its draw, and closed heats are changed with 'Score Sheet Corrections'.
    ''' </summary>
    Private Sub btn_OpenHeat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OpenHeat.Click
        Dim S As Integer = CurrentlyDisplayedSession
        Dim H As Integer = CurrentlyDisplayedHeat

        If Comp.OssHS(S, H) <> HeatStatus.NotOpenedYet Then
            MsgBox("This Heat is closed. Corrections may be done using the button named 'Score Sheet Corrections'.", MsgBoxStyle.Information, "Open not Possible")
        ElseIf vOpenSession() > 0 Then
            MsgBox("A Heat or Tie-Break is currently open for editing." & vbCrLf & vbCrLf & "It must be closed before another Heat can be opened.", MsgBoxStyle.Information, "Open not Possible")
        ElseIf Comp.OssDraw(S, H, 1) = "" Then
            MsgBox("The draw of this Heat is not ready yet.", MsgBoxStyle.Information, "Open not Possible")
        Else
            ' As when CloseHeat opens the next heat: CF first (a final that carries points forward too), then the heat and its first race.
            If Comp.hasCF(S) Then UpdateCF(S, H)
            Comp.OssHS(S, H) = HeatStatus.Active
            Comp.OssRS(S, H, 1) = RaceStatus.Open
            WriteCompFile(sp_CompFileName)
            LoadHeat(S, H)
        End If
    End Sub

End Class
