' Holds the competition form's handlers for configuring semi-finals and finals, heat start times
' and arenas, and six scoring and upload switches, plus the ranking of lines within a heat. Each
' configuration dialog is fed and read back through strings in its AccessibleName and
' AccessibleDescription or through arrays it fills in. Accepted results are written into Comp and
' saved with WriteCompFile. Every switch checkbox follows the same sequence: MouseDown raises its
' ExecuteCode flag, CheckedChanged undoes the click and opens the switches dialog, and the
' matching _Set routine applies the new state and saves it.
Imports GemBox.Spreadsheet
Imports System.Drawing
Imports System.Math
Imports System


Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Highest heat count seen in any semi-final or final session; it only rises, when the
    ''' semi/finals dialog is confirmed, and it sets the second dimension of the arrays built for
    ''' the time and arena dialog.
    ''' </summary>
    Private MaxUsedHeats As Int32
    ''' <summary>
    ''' Highest line count seen in any semi-final or final heat; like MaxUsedHeats, it only rises.
    ''' </summary>
    Private MaxUsedLines As Int32
    ''' <summary>
    ''' Number of close-race buttons restyled when the position mode changes; entries 1 through this
    ''' value of btn_CloseRace are touched.
    ''' </summary>
    Private PreparedOSSRaces As Int32
    ''' <summary>
    ''' Form-level session count that bounds the session loops in ProcessUserInputTimeArena.
    ''' </summary>
    Private TotNumSessions As Int32
    ''' <summary>
    ''' Passed to frm_ConfFin as text through its AccessibleName before that dialog is shown.
    ''' </summary>
    Private FirstTimeLoad As Boolean
    ''' <summary>
    ''' Close-race button style chosen by chbox_PosMode_Set: black, red and bold when position mode
    ''' is on, light gray, black and regular when it is off.
    ''' </summary>
    Private CloseRaceButtonBackColor As Color
    Private CloseRaceButtonForeColor As Color
    Private CloseRaceButtonFont As Font
    ''' <summary>
    ''' One flag per switch checkbox. While a flag is False, that checkbox's CheckedChanged and _Set
    ''' routines return at once. This stops changes made in code from triggering the handlers again.
    ''' </summary>
    Private chbox_OSSTestMode_ExecuteCode As Boolean
    Private chbox_AutoUploadCurHeat_ExecuteCode As Boolean
    Private chbox_AssistLiveStream_ExecuteCode As Boolean
    Private chbox_CountBack_ExecuteCode As Boolean
    Private chbox_PosMode_ExecuteCode As Boolean
    Private chbox_TotalsOnly_ExecuteCode As Boolean

    Private OSS As OnlineScoreSheet

    ''' <summary>
    ''' Gives each line of heat H in session S a finishing position from its total, highest total
    ''' first. Tied lines share a position and the next position skips past them. It stores the
    ''' result in Comp.OssPos, mirrors it on screen when the heat is displayed, and saves the file.
    ''' </summary>
    Private Sub FillInPositions(ByVal S As Int32, ByVal H As Int32)
        ' The purpose of this routine is to fill in the position numbers based on Total
        Dim Old As Boolean
        Dim TempNumb As Short
        Dim L As Int32
        Dim GG As Int32
        Dim P As Int32
        Dim Max As Double
        ' Lines are numbered from 1, so element 0 is never used.
        Dim OSSCompTot(Comp.OssNumLines(S, H)) As Double
        ' Chooses per-line values: OssGT for sessions after the first when CFtoFinals is set and
        ' for a double final that is not the first one, OssTotal in every other case.
        If Comp.CFtoFinals Then
            If Comp.isFirstSession(S) Then
                For L = 1 To Comp.OssNumLines(S, H)
                    OSSCompTot(L) = M4.Text2Double(Comp.OssTotal(S, H, L))
                Next
            Else
                For L = 1 To Comp.OssNumLines(S, H)
                    OSSCompTot(L) = M4.Text2Double(Comp.OssGT(S, H, L))
                Next
            End If
        ElseIf Comp.isSession(S) Or Comp.isSemiFinal(S) Then
            For L = 1 To Comp.OssNumLines(S, H)
                OSSCompTot(L) = M4.Text2Double(Comp.OssTotal(S, H, L))
            Next
        ElseIf Not Comp.hasDoubleFinal Then
            For L = 1 To Comp.OssNumLines(S, H)
                OSSCompTot(L) = M4.Text2Double(Comp.OssTotal(S, H, L))
            Next
        ElseIf Comp.isFirstDblFinal(S) Then
            For L = 1 To Comp.OssNumLines(S, H)
                OSSCompTot(L) = M4.Text2Double(Comp.OssTotal(S, H, L))
            Next
        Else
            For L = 1 To Comp.OssNumLines(S, H)
                OSSCompTot(L) = M4.Text2Double(Comp.OssGT(S, H, L))
            Next
        End If
        For GG = 1 To Comp.OssNumLines(S, H)
            Old = True
            ' Starts at -1 so that after the matching loop it holds the number of extra tied
            ' lines: 0 for a single winner, 1 for a two-way tie.
            TempNumb = -1
            Max = -99
            For P = 1 To Comp.OssNumLines(S, H)
                If OSSCompTot(P) > Max Then Max = OSSCompTot(P)
            Next
            For P = 1 To Comp.OssNumLines(S, H)
                If OSSCompTot(P) = Max Then
                    TempNumb += 1
                    Comp.OssPos(S, H, P) = CStr(GG)
                    If S = CurrentlyDisplayedSession And H = CurrentlyDisplayedHeat Then tbox_Pos(P).Text = CStr(GG)
                    ' Sets a line that has been placed to -99, the same value Max starts at, so it
                    ' cannot win a later pass while unplaced totals above -99 remain.
                    OSSCompTot(P) = -99
                End If
            Next
            ' Skips the positions used up by a tie; the For statement then adds its usual 1.
            GG = GG + TempNumb
        Next
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub AutoSaveOSS()
    End Sub

    ''' <summary>
    ''' Confirms the semi-final and final layout and, when the last session is already closed,
    ''' clears tie-breaks and draws so they are worked out again. It then saves and rebuilds the
    ''' session button panel.
    ''' </summary>
    Private Sub btn_ConfirmSemiAndFinals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ConfirmSemiAndFinals.Click
        Dim UserResponce As DialogResult
        ' VB's And binds tighter than Or, so this blocks the dialog when the one semi-final has
        ' started, or when there is no semi-final and the finals have started.
        If Comp.NumSemiFinals = 1 And Comp.SemiFinalsStarted Or Comp.NumSemiFinals = 0 And Comp.FinalsStarted Then
            MsgBox("The (Semi)-Finals have started. Please use OSS Update instead.")
            Exit Sub
        End If

        ProcessUserInputConfirmSemiAndFinals(UserResponce)
        ' Only Cancel stops here; a No from the save confirmation still goes on to rebuild the
        ' arrays and the panel.
        If UserResponce = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Call ConfigureOssArrays2()
        ' Resets only while neither semi-finals nor finals have begun, so no draw already in use
        ' is wiped.
        If Comp.SessionClosed(Comp.NumSessions) And Not (Comp.SemiFinalsStarted Or Comp.FinalsStarted) Then
            Dim S, H, L As Int32
            Dim BoxTitle As String
            Dim Part1, Part2, Part3 As String

            BoxTitle = "Tie-Break and (Semi)-Finals are Reset"

            Part1 = "The Sessions are closed." & ControlChars.CrLf & ControlChars.CrLf
            Part2 = "Tie-Breaks (if they exist) will be cleared and recalculated." & ControlChars.CrLf & ControlChars.CrLf
            Part3 = "The Draw for the Semi-Final (if used) and for the Finals will be cleared and recalculated."
            MessageBox.Show(Part1 & Part2 & Part3, BoxTitle, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Comp.TB1_Exists = False
            Comp.TB2_Exists = False
            ' Clears the draw of every heat from the first semi-final through the last final
            ' session.
            For S = Comp.FirstSemiFinal To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
                For H = 1 To Comp.OssNumHeats(S)
                    For L = 1 To Comp.OssNumLines(S, H)
                        Comp.OssDraw(S, H, L) = ""
                    Next
                Next
            Next
            ' Points the display at the last heat of the last session before CloseHeat runs on it.
            CurrentlyDisplayedSession = Comp.NumSessions
            CurrentlyDisplayedHeat = Comp.OssNumHeats(Comp.NumSessions)
            Call CloseHeat()
            ' Both flags were cleared above, so a tie-break is loaded only if CloseHeat sets one
            ' of them again; otherwise the closed heat is reloaded.
            If Comp.TB1_Exists Then
                LoadTieBreak(1)
            ElseIf Comp.TB2_Exists Then
                LoadTieBreak(2)
            Else
                Call LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
            End If
        End If
        ' The file is saved and the panel rebuilt whether or not the reset ran.
        WriteCompFile(sp_CompFileName)


        Call CreateSessionButtonPanel()

        Call RePositionSessionButtonPanel()
    End Sub


    ''' <summary>
    ''' Shows frm_ConfFin, parses the heat and line counts it returns, asks for save confirmation,
    ''' and writes the counts into Comp. The final dialog result is returned through returnStatus
    ''' for the caller to act on.
    ''' </summary>
    Private Sub ProcessUserInputConfirmSemiAndFinals(ByRef returnStatus As System.Windows.Forms.DialogResult)
        '-----------------------------------------------------------------------------------
        ' This routine is used to confirm the number of semi-finals and finals.
        '-----------------------------------------------------------------------------------
        Dim UserResponce As DialogResult = Windows.Forms.DialogResult.None
        Dim Q As Int32
        Dim Finals As Int32
        Dim SemiFinals As Int32
        Dim TempSF() As Int32
        Dim TempF() As Int32
        Dim ValidInfo As Boolean
        Dim LowerFinals As Boolean
        Dim AllSemiFinalsUsed As Boolean
        Dim AllFinalsUsed As Boolean
        Dim i As Int32
        Dim FF As Int32
        Dim BoxTitle As String
        ValidInfo = False
        LowerFinals = False
        AllSemiFinalsUsed = False
        AllFinalsUsed = False
        BoxTitle = "Configure (Semi-)Finals"
        ' present dialog window
        ' -----------------------------------------------------------------------------
        Dim frm1 As New frm_ConfFin
        ' The Boolean is sent as its text form, "True" or "False".
        frm1.AccessibleName = FirstTimeLoad
        UserResponce = frm1.ShowDialog()

        ' process data
        ' -----------------------------------------------------------------------------
        ' parse the input data.
        If UserResponce = Windows.Forms.DialogResult.OK Then
            ' Parsing is done only for zero or one semi-final sessions.
            If Comp.NumSemiFinals = 0 Then
                ' With no semi-final, AccessibleName carries the number of finals and
                ' AccessibleDescription one line count per final. For example "3" and "6,6,5" give
                ' TempF(1..3) = 6, 6, 5.
                Finals = frm1.AccessibleName
                ' try to convert all input data into integer arrays
                Dim ValuesF As String() = frm1.AccessibleDescription.Split(New Char() {","c})
                ReDim TempF(Finals)
                For Q = 1 To Finals
                    ' The text is converted implicitly; if there are fewer values than finals or a
                    ' value is not a number, an exception is thrown.
                    TempF(Q) = ValuesF(Q - 1)
                Next
            ElseIf Comp.NumSemiFinals = 1 Then
                ' With one semi-final, AccessibleName carries three fields, the lower-finals flag,
                ' the semi-final heat count and the final heat count, for example "False,2,3".
                Dim values1 As String() = frm1.AccessibleName.Split(New Char() {","c})
                LowerFinals = values1(0)
                SemiFinals = values1(1)
                Finals = values1(2)
                ' AccessibleDescription lists the semi-final line counts first and then the final
                ' line counts, read in order with one running index i. For example "8,8,6,6,5"
                ' with 2 semi-finals and 3 finals gives TempSF = 8, 8 and TempF = 6, 6, 5.
                Dim values2 As String() = frm1.AccessibleDescription.Split(New Char() {","c})
                ReDim TempSF(SemiFinals)
                ReDim TempF(Finals)
                i = 0
                For Q = 1 To SemiFinals
                    TempSF(Q) = values2(i)
                    i = i + 1
                Next
                For Q = 1 To Finals
                    TempF(Q) = values2(i)
                    i = i + 1
                Next
            End If
        End If
        frm1.Dispose()

        ' -----------------------------------------------------------------------------
        ' notification regarding Save
        If UserResponce = Windows.Forms.DialogResult.OK Then
            ' When the save prompt has been turned off, OK is kept; otherwise frm_SaveConfirm2
            ' replaces the response, which may be Yes, OK, No or Cancel.
            If spDisSaveMsg1 Then
                UserResponce = Windows.Forms.DialogResult.OK
            Else
                ' A one-element array is passed so the confirmation form can set the
                ' do-not-show-again choice in it, and that choice is read back below.
                Dim DoNotShowAgain(0) As Boolean
                Dim frm As New frm_SaveConfirm2(Me.Name, "N/A", BoxTitle, DoNotShowAgain)
                UserResponce = frm.ShowDialog()
                frm.Dispose()
                If DoNotShowAgain(0) = True Then
                    spDisSaveMsg1 = True
                End If
            End If
        End If

        ' Update Comp()
        ' -----------------------------------------------------------------------------
        If UserResponce = Windows.Forms.DialogResult.Yes Or UserResponce = Windows.Forms.DialogResult.OK Then
            ' Raises the high-water marks only; fewer heats or lines than before never shrink
            ' them.
            If Comp.NumSemiFinals = 1 Then
                If MaxUsedHeats < SemiFinals Then MaxUsedHeats = SemiFinals
            End If
            If MaxUsedHeats < Finals Then MaxUsedHeats = Finals
            If Comp.NumSemiFinals = 1 Then
                For Q = 1 To SemiFinals
                    If MaxUsedLines < TempSF(Q) Then MaxUsedLines = TempSF(Q)
                Next
            End If
            For Q = 1 To Finals
                If MaxUsedLines < TempF(Q) Then MaxUsedLines = TempF(Q)
            Next
            If Comp.NumSemiFinals = 1 Then
                Comp.OssNumHeats(Comp.FirstSemiFinal) = SemiFinals
            End If
            ' Every final session from FirstFinal to LastFinal gets the same heat count and the
            ' same line count per heat.
            For FF = Comp.FirstFinal To Comp.LastFinal
                Comp.OssNumHeats(FF) = Finals
            Next
            If Comp.NumSemiFinals = 1 Then
                For Q = 1 To Comp.OssNumHeats(Comp.FirstSemiFinal)
                    Comp.OssNumLines(Comp.FirstSemiFinal, Q) = TempSF(Q)
                Next
            End If
            For FF = Comp.FirstFinal To Comp.LastFinal
                For Q = 1 To Comp.OssNumHeats(FF)
                    Comp.OssNumLines(FF, Q) = TempF(Q)
                Next
            Next
            Comp.LowerFinals = LowerFinals
            If Comp.LowerFinals Then
                Dim FFinSession As Int32
                ' Takes the session two past the last regular session as the one holding the
                ' finals that are split. With 5 heats there it records 1 upper final, the B final
                ' as heat 2, and 5 - 2 = 3 lower finals.
                FFinSession = Comp.NumSessions + 1 + 1
                Comp.NumUpperFinals = 1
                Comp.B_FinalNum = 2
                Comp.NumLowerFinals = Comp.OssNumHeats(FFinSession) - Comp.B_FinalNum
                Comp.OsxAdvancedRacesMode(FFinSession) = True
            End If
        End If
        ' Only a Cancel from either dialog shows this message; a No leaves Comp unchanged without
        ' telling the user.
        If UserResponce = Windows.Forms.DialogResult.Cancel Then
            MsgBox("No configuration was done. It can be done later.")
        End If
        ' for testing purposes.
        ' -----------------------------------------------------------------------------
        If UserResponce = Windows.Forms.DialogResult.Yes Or UserResponce = Windows.Forms.DialogResult.OK Or UserResponce = Windows.Forms.DialogResult.Cancel Then
        Else
            If tpAutoTest Then
                MsgBox("Internal Error! Invalid UserResponce = " & UserResponce)
            End If
        End If
        returnStatus = UserResponce
    End Sub

    ''' <summary>
    ''' Opens the start time and arena dialog.
    ''' </summary>
    Private Sub btn_ConfAddHeatInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ConfAddHeatInfo.Click
        Call ProcessUserInputTimeArena()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Copies each heat's start weekday, start time and arena into arrays and lets frm_TimeArena
    ''' edit them in place. After confirmation the arrays are written back to Comp and saved.
    ''' </summary>
    Private Sub ProcessUserInputTimeArena()
        Dim s2 As Int32
        Dim h2 As Int32
        Dim LoadTemplateFile As Boolean
        Dim UserResponce As DialogResult = Windows.Forms.DialogResult.None
        Dim DefaultStartWeekday As String()
        Dim DefaultStartTime As System.DateTime()
        Dim DefaultArena As String()
        Dim StartWeekday As String(,)
        Dim StartTime As System.DateTime(,)
        Dim Arena As String(,)
        Dim AllSemiFinalsUsed As Boolean = False
        Dim AllFinalsUsed As Boolean = False
        Dim LowerFinals As Boolean = False
        Dim ValidInfo As Boolean = False
        Dim BoxTitle As String
        BoxTitle = "Configure Start Time and Arena"
        ' The defaults are wrapped in one-element arrays so the dialog can replace them and the
        ' new values can be read back from element 0.
        ReDim DefaultStartWeekday(0)
        DefaultStartWeekday(0) = Comp.DefaultStartWeekday
        ReDim DefaultStartTime(0)
        DefaultStartTime(0) = Comp.DefaultStartTime
        ReDim DefaultArena(0)
        DefaultArena(0) = Comp.DefaultArena
        ' Arrays are sized from Comp.TotNumSessions and MaxUsedHeats while the loops below run to
        ' the form's TotNumSessions and each session's OssNumHeats. Those loop bounds must stay
        ' within the array sizes, or indexing throws.
        ReDim StartWeekday(Comp.TotNumSessions, MaxUsedHeats)
        ReDim StartTime(Comp.TotNumSessions, MaxUsedHeats)
        ReDim Arena(Comp.TotNumSessions, MaxUsedHeats)

        For s2 = 1 To TotNumSessions
            For h2 = 1 To Comp.OssNumHeats(s2)
                StartWeekday(s2, h2) = Comp.HeatStartWeekday(s2, h2)
                ' A start time more than 110 years before the current year, such as the year 1 of
                ' an unset DateTime, is shown as the first heat's start time instead.
                If Comp.HeatStartTime(s2, h2).Year _
                    < DateTime.Now.Year - 110 Then
                    StartTime(s2, h2) = Comp.HeatStartTime(1, 1)
                Else
                    StartTime(s2, h2) = Comp.HeatStartTime(s2, h2)
                End If

                Arena(s2, h2) = Comp.HeatArena(s2, h2)
            Next
        Next

        Dim frm1 As New frm_TimeArena(DefaultStartWeekday, DefaultStartTime, _
                                      DefaultArena, StartWeekday, StartTime, Arena)
        ' The dialog is given the arrays themselves, so edits made in it are already in
        ' StartWeekday, StartTime, Arena and the default arrays when it closes.
        UserResponce = frm1.ShowDialog()
        frm1.Dispose()

        ' save confirmation check.
        ' -----------------------------------------------------------------------------
        If UserResponce = DialogResult.OK Then
            If LoadTemplateFile Then
            Else
                ' Uses the same do-not-show-again setting, spDisSaveMsg1, as the semi/finals
                ' confirmation, so turning off one prompt turns off both.
                If spDisSaveMsg1 Then
                    UserResponce = DialogResult.OK
                Else
                    Dim DoNotShowAgain(0) As Boolean
                    Dim frm As New frm_SaveConfirm2(Me.Name, "N/A", BoxTitle, DoNotShowAgain)
                    UserResponce = frm.ShowDialog()
                    frm.Dispose()
                    If DoNotShowAgain(0) = True Then
                        spDisSaveMsg1 = True
                    End If
                End If
            End If
        End If

        ' -----------------------------------------------------------------------------
        ' Modify Comp based on the data provided.
        ' -----------------------------------------------------------------------------
        If LoadTemplateFile And UserResponce = DialogResult.OK Then

        End If

        If LoadTemplateFile And UserResponce <> DialogResult.OK Then
            If UserResponce = DialogResult.Yes Then

            End If
        End If

        ' Writes back to Comp on both Yes and OK, using the same loop bounds that filled the
        ' arrays.
        If UserResponce = DialogResult.Yes Or UserResponce = DialogResult.OK Then
            Comp.DefaultStartWeekday = DefaultStartWeekday(0)
            Comp.DefaultStartTime = DefaultStartTime(0)
            Comp.DefaultArena = DefaultArena(0)
            For s2 = 1 To TotNumSessions
                For h2 = 1 To Comp.OssNumHeats(s2)
                    Comp.HeatStartWeekday(s2, h2) = StartWeekday(s2, h2)
                    Comp.HeatStartTime(s2, h2) = StartTime(s2, h2)
                    Comp.HeatArena(s2, h2) = Arena(s2, h2)
                Next
            Next
            WriteCompFile(sp_CompFileName)
        End If

        If LoadTemplateFile Then
            If UserResponce = DialogResult.Yes Then

            End If
        End If

        If UserResponce = DialogResult.Cancel Then

        End If

        ' for testing purposes.
        ' -----------------------------------------------------------------------------
        If UserResponce = DialogResult.Yes Or UserResponce = DialogResult.OK Or UserResponce = DialogResult.Cancel Then
        Else
            If tpAutoTest Then
                MsgBox("Internal Error! Invalid UserResponce = " & UserResponce)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the switches dialog as a user action, without initialisation.
    ''' </summary>
    Private Sub btn_OssSwitches_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OssSwitches.Click
        Call ConfigureOssSwitches(False, False)
        Exit Sub

    End Sub
    Private Sub ProcessUserInputOssSwitches()
        Exit Sub

    End Sub
    ''' <summary>
    ''' Shows frm_OSSswitches with the current switch values and calls the setter of each switch
    ''' whose value changed. chboxInitialize and firstTime decide whether a setter saves to Comp.
    ''' </summary>
    Private Sub ConfigureOssSwitches(ByVal chboxInitialize As Boolean, ByVal firstTime As Boolean)
        Dim A() As String
        Dim B() As String
        Dim Frm1 As New frm_OSSswitches
        With Frm1
            ' Six values in a fixed order: totals only, position mode, count back, auto upload,
            ' live stream assist, test mode. The indexes of A and B below depend on this order.
            .AccessibleName = Comp.TotalsOnly & "," _
                    & Comp.PosMode & "," _
                    & Comp.OSSCountBack & "," _
                    & Comp.OSSAutoUploadMode & "," _
                    & Comp.AssistLiveStream & "," _
                    & Comp.OSSTestMode
            ' Tells the dialog whether the first session has started and whether the last session
            ' is closed.
            Frm1.AccessibleDescription = Comp.SessionStarted(1) & "," _
                   & Comp.SessionClosed(Comp.NumSessions)
            ' The values are captured before the dialog opens, so only fields the dialog actually
            ' changes are applied.
            A = Frm1.AccessibleName.Split(New Char() {","c})
            ' The dialog result is not checked; only the string left in AccessibleName decides
            ' what changes.
            Frm1.ShowDialog()
            B = Frm1.AccessibleName.Split(New Char() {","c})
        End With

        ' Only switches that changed call their setter. The ExecuteCode flag is raised first
        ' because each setter returns immediately without it. chboxInitialize and firstTime pass
        ' through to the setter unchanged.
        If A(0) <> B(0) Then
            chbox_TotalsOnly_ExecuteCode = True
            ' The text value is converted implicitly to the Boolean parameter.
            chbox_TotalsOnly_Set(B(0), chboxInitialize, firstTime)
        End If

        If A(1) <> B(1) Then
            chbox_PosMode_ExecuteCode = True
            chbox_PosMode_Set(B(1), chboxInitialize, firstTime)
        End If

        If A(2) <> B(2) Then
            chbox_CountBack_ExecuteCode = True
            chbox_CountBack_Set(B(2), chboxInitialize, firstTime)
        End If

        If A(3) <> B(3) Then
            chbox_AutoUploadCurHeat_ExecuteCode = True
            chbox_AutoUploadCurHeat_Set(B(3), chboxInitialize, firstTime)
        End If

        If A(4) <> B(4) Then
            chbox_AssistLiveStream_ExecuteCode = True
            chbox_AssistLiveStream_Set(B(4), chboxInitialize, firstTime)
        End If

        If A(5) <> B(5) Then
            chbox_OSSTestMode_ExecuteCode = True
            chbox_OSSTestMode_Set(B(5), chboxInitialize, firstTime)
        End If

        Frm1.Dispose()
        Exit Sub

    End Sub
    ''' <summary>
    ''' The flag is raised only on a mouse press, so a CheckedChanged that follows a click runs
    ''' while one caused by code does not.
    ''' </summary>
    Private Sub chbox_TotalsOnly_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chbox_TotalsOnly.MouseDown
        chbox_TotalsOnly_ExecuteCode = True
        Exit Sub

    End Sub

    ''' <summary>
    ''' Undoes the click and sends the change through the switches dialog instead. The flag is
    ''' cleared before Checked is reset, so the CheckedChanged raised by that reset returns at once.
    ''' </summary>
    Private Sub chbox_TotalsOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbox_TotalsOnly.CheckedChanged
        If Not chbox_TotalsOnly_ExecuteCode Then
            Exit Sub
        End If
        chbox_TotalsOnly_ExecuteCode = False
        chbox_TotalsOnly.Checked = Not chbox_TotalsOnly.Checked
        Call ConfigureOssSwitches(False, False)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Applies the totals-only state to the checkbox, styles it, and when needed clears the
    ''' "OssTRRE" dictionary, stores the value in Comp, saves, and reloads the displayed heat.
    ''' </summary>
    Private Sub chbox_TotalsOnly_Set(ByVal chboxNewState As Boolean, ByVal chboxInitialize As Boolean, _
                                     Optional ByVal firstTime As Boolean = False)

        If Not chbox_TotalsOnly_ExecuteCode Then
            Exit Sub
        End If
        ' The flag is cleared before Checked is set, so the CheckedChanged raised by the
        ' assignment returns without reopening the dialog.
        chbox_TotalsOnly_ExecuteCode = False

        Dim ChangeOccured As Boolean = False
        If chbox_TotalsOnly.Checked <> chboxNewState Then
            chbox_TotalsOnly.Checked = chboxNewState
            ChangeOccured = True
        End If

        If Not chboxInitialize Then
            ' Once sessions have started, a user change shows this message but the change is still
            ' applied.
            If Comp.SessionsStarted Then
                MsgBox("ERROR")
            End If
        End If

        If chboxNewState Then
            chbox_TotalsOnly.Font = New System.Drawing.Font(chbox_TotalsOnly.Font.FontFamily, _
                chbox_TotalsOnly.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_TotalsOnly.ForeColor = Color.Red
        Else
            chbox_TotalsOnly.Font = New System.Drawing.Font(chbox_TotalsOnly.Font.FontFamily, _
                chbox_TotalsOnly.Font.Size, FontStyle.Regular)
            chbox_TotalsOnly.ForeColor = Color.Gray
        End If

        ' Saves on the first initialisation, or on a user change that actually altered the box. An
        ' initialisation that is not the first one only restyles the box.
        If (chboxInitialize And firstTime) Or (Not chboxInitialize And ChangeOccured) Then
            Comp.ClearDict("OssTRRE")
            Comp.TotalsOnly = chbox_TotalsOnly.Checked
            WriteCompFile(sp_CompFileName)
        End If

        ' Only a user change reloads the current heat; initialisation does not.
        If (Not chboxInitialize And ChangeOccured) Then
            LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
        End If
        Exit Sub

    End Sub
    Private Sub chbox_PosMode_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbox_PosMode.MouseDown
        chbox_PosMode_ExecuteCode = True
        Exit Sub
    End Sub

    ''' <summary>
    ''' Same undo-and-reopen handling as the totals-only box.
    ''' </summary>
    Private Sub chbox_PosMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbox_PosMode.CheckedChanged
        If Not chbox_PosMode_ExecuteCode Then
            Exit Sub
        End If
        chbox_PosMode_ExecuteCode = False
        chbox_PosMode.Checked = Not chbox_PosMode.Checked
        Call ConfigureOssSwitches(False, False)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Applies the position-mode state, restyles the checkbox and the prepared close-race buttons,
    ''' and stores the value under the same save rule as the other switches.
    ''' </summary>
    Private Sub chbox_PosMode_Set(ByVal chboxNewState As Boolean, ByVal chboxInitialize As Boolean, _
                                  Optional ByVal firstTime As Boolean = False)
        If Not chbox_PosMode_ExecuteCode Then
            Exit Sub
        End If
        chbox_PosMode_ExecuteCode = False

        Dim ChangeOccured As Boolean = False
        If chbox_PosMode.Checked <> chboxNewState Then
            chbox_PosMode.Checked = chboxNewState
            ChangeOccured = True
        End If

        If chboxNewState Then
            chbox_PosMode.Font = New System.Drawing.Font(chbox_PosMode.Font.FontFamily, _
                chbox_PosMode.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_PosMode.ForeColor = Color.Red
            ' The button style is kept in form fields, separate from the checkbox, so it can be
            ' applied to the close-race buttons.
            CloseRaceButtonBackColor = Color.Black
            CloseRaceButtonForeColor = Color.Red
            CloseRaceButtonFont = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)
        Else
            chbox_PosMode.Font = New System.Drawing.Font(chbox_PosMode.Font.FontFamily, _
                chbox_PosMode.Font.Size, FontStyle.Regular)
            chbox_PosMode.ForeColor = Color.Gray
            CloseRaceButtonBackColor = Color.LightGray
            CloseRaceButtonForeColor = Color.Black
            CloseRaceButtonFont = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular)
        End If

        ' Skipped while the button array has not been created; otherwise buttons 1 through
        ' PreparedOSSRaces are restyled.
        If btn_CloseRace IsNot Nothing Then
            Dim LN As Int32
            For LN = 1 To PreparedOSSRaces
                btn_CloseRace(LN).BackColor = CloseRaceButtonBackColor
                btn_CloseRace(LN).ForeColor = CloseRaceButtonForeColor
                btn_CloseRace(LN).Font = CloseRaceButtonFont
            Next
        End If

        If (chboxInitialize And firstTime) Or (Not chboxInitialize And ChangeOccured) Then
            Comp.PosMode = chbox_PosMode.Checked
            WriteCompFile(sp_CompFileName)
        End If
        Exit Sub
    End Sub
    Private Sub chbox_CountBack_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chbox_CountBack.MouseDown
        chbox_CountBack_ExecuteCode = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Same undo-and-reopen handling as the other switch boxes.
    ''' </summary>
    Private Sub chbox_CountBack_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbox_CountBack.CheckedChanged
        If Not chbox_CountBack_ExecuteCode Then
            Exit Sub
        End If
        chbox_CountBack_ExecuteCode = False
        chbox_CountBack.Checked = Not chbox_CountBack.Checked
        Call ConfigureOssSwitches(False, False)

        Exit Sub
    End Sub
    ''' <summary>
    ''' Applies the count-back state and styling, and stores it in Comp.OSSCountBack under the
    ''' shared save rule.
    ''' </summary>
    Private Sub chbox_CountBack_Set(ByVal chboxNewState As Boolean, ByVal chboxInitialize As Boolean, _
                              Optional ByVal firstTime As Boolean = False)

        If Not chbox_CountBack_ExecuteCode Then
            Exit Sub
        End If
        chbox_CountBack_ExecuteCode = False

        Dim ChangeOccured As Boolean = False
        If chbox_CountBack.Checked <> chboxNewState Then
            chbox_CountBack.Checked = chboxNewState
            ChangeOccured = True
        End If

        If chboxNewState Then
            chbox_CountBack.Font = New System.Drawing.Font(chbox_CountBack.Font.FontFamily, _
                        chbox_CountBack.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_CountBack.ForeColor = Color.Red
        Else
            chbox_CountBack.Font = New System.Drawing.Font(chbox_CountBack.Font.FontFamily, _
               chbox_CountBack.Font.Size, FontStyle.Regular)
            chbox_CountBack.ForeColor = Color.Gray
        End If

        If (chboxInitialize And firstTime) Or (Not chboxInitialize And ChangeOccured) Then
            Comp.OSSCountBack = chbox_CountBack.Checked
            WriteCompFile(sp_CompFileName)
        End If
        Exit Sub
    End Sub

    Private Sub chbox_AutoUploadCurHeat_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbox_AutoUploadCurHeat.MouseDown
        chbox_AutoUploadCurHeat_ExecuteCode = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Same undo-and-reopen handling as the other switch boxes.
    ''' </summary>
    Private Sub chbox_AutoUploadCurHeat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbox_AutoUploadCurHeat.CheckedChanged
        If Not chbox_AutoUploadCurHeat_ExecuteCode Then
            Exit Sub
        End If
        chbox_AutoUploadCurHeat_ExecuteCode = False
        chbox_AutoUploadCurHeat.Checked = Not chbox_AutoUploadCurHeat.Checked
        Call ConfigureOssSwitches(False, False)

        Exit Sub
    End Sub
    ''' <summary>
    ''' Applies the auto-upload state and styling, and stores it in Comp.OSSAutoUploadMode under the
    ''' shared save rule.
    ''' </summary>
    Private Sub chbox_AutoUploadCurHeat_Set(ByVal chboxNewState As Boolean, ByVal chboxInitialize As Boolean, _
                                      Optional ByVal firstTime As Boolean = False)
        If Not chbox_AutoUploadCurHeat_ExecuteCode Then
            Exit Sub
        End If
        chbox_AutoUploadCurHeat_ExecuteCode = False

        Dim ChangeOccured As Boolean = False
        If chbox_AutoUploadCurHeat.Checked <> chboxNewState Then
            chbox_AutoUploadCurHeat.Checked = chboxNewState
            ChangeOccured = True
        End If

        If chboxNewState Then
            chbox_AutoUploadCurHeat.Font = New System.Drawing.Font(chbox_AutoUploadCurHeat.Font.FontFamily, _
                chbox_AutoUploadCurHeat.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_AutoUploadCurHeat.ForeColor = Color.Red
        Else
            chbox_AutoUploadCurHeat.Font = New System.Drawing.Font(chbox_AutoUploadCurHeat.Font.FontFamily, _
               chbox_AutoUploadCurHeat.Font.Size, FontStyle.Regular)
            chbox_AutoUploadCurHeat.ForeColor = Color.Gray
        End If

        If (chboxInitialize And firstTime) Or (Not chboxInitialize And ChangeOccured) Then
            Comp.OSSAutoUploadMode = chbox_AutoUploadCurHeat.Checked
            WriteCompFile(sp_CompFileName)
        End If
        Exit Sub

    End Sub
    Private Sub chbox_AssistLiveStream_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chbox_AssistLiveStream.MouseDown
        chbox_AssistLiveStream_ExecuteCode = True
        Exit Sub

    End Sub
    ''' <summary>
    ''' Same undo-and-reopen handling as the other switch boxes.
    ''' </summary>
    Private Sub chbox_AssistLiveStream_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbox_AssistLiveStream.CheckedChanged
        If Not chbox_AssistLiveStream_ExecuteCode Then
            Exit Sub
        End If
        chbox_AssistLiveStream_ExecuteCode = False
        chbox_AssistLiveStream.Checked = Not chbox_AssistLiveStream.Checked
        Call ConfigureOssSwitches(False, False)

        Exit Sub

    End Sub
    ''' <summary>
    ''' Applies the live-stream assist state and styling. When it saves, it also calls
    ''' UploadLiveStream1 after Comp is updated and before the file is written.
    ''' </summary>
    Private Sub chbox_AssistLiveStream_Set(ByVal chboxNewState As Boolean, ByVal chboxInitialize As Boolean, _
                                      Optional ByVal firstTime As Boolean = False)
        If Not chbox_AssistLiveStream_ExecuteCode Then
            Exit Sub
        End If
        chbox_AssistLiveStream_ExecuteCode = False

        Dim ChangeOccured As Boolean = False
        If chbox_AssistLiveStream.Checked <> chboxNewState Then
            chbox_AssistLiveStream.Checked = chboxNewState
            ChangeOccured = True
        End If

        If chboxNewState Then
            chbox_AssistLiveStream.Font = New System.Drawing.Font(chbox_AssistLiveStream.Font.FontFamily, _
                chbox_AssistLiveStream.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_AssistLiveStream.ForeColor = Color.Red
        Else
            chbox_AssistLiveStream.Font = New System.Drawing.Font(chbox_AssistLiveStream.Font.FontFamily, _
               chbox_AssistLiveStream.Font.Size, FontStyle.Regular)
            chbox_AssistLiveStream.ForeColor = Color.Gray
        End If

        If (chboxInitialize And firstTime) Or (Not chboxInitialize And ChangeOccured) Then
            Comp.AssistLiveStream = chbox_AssistLiveStream.Checked
            UploadLiveStream1()
            WriteCompFile(sp_CompFileName)
        End If
        Exit Sub

    End Sub

End Class
