' Tracks race progress through the sessions, semi-finals and finals held in Comp and lays out the
' panels and dynamic buttons of frm_OSS. ReSetHeatStatus and DeletePopulatedTPIs edit the shared
' Comp arrays and then save them with WriteCompFile. vOpenSession reads heat and tie-break status
' to pick the session that is in play. The resize and expand routines first let
' ReConfigureFormPanels2 size the header, control and data panels, then fit the info and tie-break
' panels below the button strip, because that fitting reads the new size of pnl_FormData.
' CreateSessionButtonPanel rebuilds the button strip and wires its handlers.
Option Explicit On

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

#Region " Variables local to frm_OSS."

    'These variables are defined local to frm_OSS BUT can be seen throughout frm_OSS ONLY!!!
    Private MaxUsedSessions As Integer

    ''' <summary>
    ''' Starting BackColor of both tie-break buttons; it must be set before CreateSessionButtonPanel
    ''' runs.
    ''' </summary>
    Private ColorButtonPanelNotViewed As Color

    ''' <summary>
    ''' Indexed 1 and 2 for the two tie breaks, so both arrays must reach index 2 before
    ''' vOpenSession, the resize handler or either Expand routine runs.
    ''' </summary>
    Private TB_Exists() As Boolean
    ''' <summary>
    ''' Read together with TB_Exists; only a status of TBStatus.Active counts in vOpenSession.
    ''' </summary>
    Private TB_Status() As TBStatus

    'These are panels to hold the Tie Break Teams - One Panel per TB Team.
    Private pnl_TB() As Panel

    ''' <summary>
    ''' Indexed 1 to MaxUsedSessions, and btn_Heat is indexed (session, heat); index 0 of each
    ''' dimension is never filled.
    ''' </summary>
    Private btn_Session() As Button
    Private btn_Heat(,) As Button

    Private btn_TBsBeforeSemiFinals As Button
    Private btn_TBsBeforeFinals As Button

#End Region

#Region " Local Subroutines."

    ''' <summary>
    ''' Finds the first Comp.OssRRE entry that is still empty and marks its heat Active and its race
    ''' Open, so the data shows that point as still in progress.
    ''' </summary>
    Private Sub ReSetHeatStatus()
        'Make sure the last session/heat is not Closed.
        'Should be called before populating the OnlineScoreSheet Array.

        Dim IsHeatActive As Boolean = False
        Dim xSession As Integer
        Dim xHeat As Integer
        Dim xRace As Integer
        Dim xLine As Integer
        Dim MinHeat As Integer
        Dim MaxHeat As Integer
        Dim StepHeat As Integer

        ' Ordinary sessions, semi-finals and finals share one index range, e.g. with 3 sessions, 1
        ' semi-final and 2 finals, sessions 4 and below scan heats upwards and sessions 5 and 6
        ' scan them downwards.
        For xSession = 1 To (Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals)
            Select Case xSession
                Case Is <= Comp.NumSessions + Comp.NumSemiFinals
                    MinHeat = 1
                    MaxHeat = Comp.OssNumHeats(xSession)
                    StepHeat = 1
                ' Finals walk their heats from the highest down to 1. A session with zero heats
                ' gives a loop such as 0 To 1 Step -1, which runs no times.
                Case Is > Comp.NumSessions + Comp.NumSemiFinals
                    MinHeat = Comp.OssNumHeats(xSession)
                    MaxHeat = 1
                    StepHeat = -1
            End Select

            For xHeat = MinHeat To MaxHeat Step StepHeat
                For xRace = 1 To Comp.OsxNumRaces(xSession, xHeat)
                    For xLine = 1 To Comp.OssNumLines(xSession, xHeat)
                        ' Only the first empty entry found is acted on; the Exit For chain below
                        ' leaves all four loops straight away, so at most one heat and one race
                        ' change.
                        If Comp.OssRRE(xSession, xHeat, xRace, xLine) = "" Then
                            IsHeatActive = True

                            Comp.OssHS(xSession, xHeat) = HeatStatus.Active
                            Comp.OssRS(xSession, xHeat, xRace) = RaceStatus.Open
                        End If

                        If IsHeatActive Then Exit For
                    Next
                    If IsHeatActive Then Exit For
                Next
                If IsHeatActive Then Exit For
            Next
            If IsHeatActive Then Exit For
        Next

        ' The file is written even when no empty entry was found and nothing changed.
        WriteCompFile(sp_CompFileName)
    End Sub

    ''' <summary>
    ''' Resets TranOss to a near-empty state with Status -1.
    ''' </summary>
    Private Sub ClearTranOssArray()
        Dim Fields() As System.Reflection.FieldInfo
        Dim Field As System.Reflection.FieldInfo
        Dim xField As Integer

        Fields = GetType(OnlineScoreSheet).GetFields()
        For xField = 0 To Fields.Length - 1
            Field = Fields(xField)
        Next xField

        TranOss.Status = -1
        ' Each array keeps the rank its field declares but gets upper bound 0 in every dimension,
        ' so loops that start at index 1 run no times.
        TranOss.NumHeats = New Integer(0) {}
        TranOss.xNumRaces = New Integer(0, 0) {}
        TranOss.NumLines = New Integer(0, 0) {}
        TranOss.HS = New HeatStatus(0, 0) {}
        TranOss.RS = New RaceStatus(0, 0, 0) {}
        TranOss.xRaces = New String(0, 0, 0) {}
        TranOss.NumTPI = New Integer(0) {}
        TranOss.Draw = New String(0, 0, 0) {}
        TranOss.RRE = New String(0, 0, 0, 0) {}
        TranOss.TRRE = New String(0, 0, 0) {}
        TranOss.RRS = New String(0, 0, 0, 0) {}
        TranOss.UsePP = New Boolean(0, 0) {}
        TranOss.PP = New String(0, 0, 0) {}
        TranOss.Total = New String(0, 0, 0) {}
        TranOss.CF = New String(0, 0, 0) {}
        TranOss.GT = New String(0, 0, 0) {}
        TranOss.Pos = New String(0, 0, 0) {}
        TranOss.NewUnitID = New String(0) {}
        TranOss.NewUnitName = New String(0) {}
        TranOss.TBeF = New Boolean(0) {}
        TranOss.TBeFPos = New String(0, 0) {}
        TranOss.TBeFGroup = New String(0, 0) {}
        TranOss.NumTPI = New Integer(0) {}
    End Sub

    Private Function vUnitToReCalculate() As Integer
        'Set this to the Unit to re-calculated, if so required.

    End Function

    Private Function vFinalHeatToReCalculated() As Boolean()

    End Function

    ''' <summary>
    ''' Returns the first session, counting sessions, semi-finals and finals in order, that has any
    ''' heat marked Active. If none has one, the active tie breaks decide, and 0 means nothing is
    ''' open.
    ''' </summary>
    Public Function vOpenSession() As Integer
        Dim xSession As Integer
        Dim xHeat As Integer
        Dim MaxSession As Integer

        ' Example: 4 sessions, 1 semi-final and 2 finals give session numbers 1 to 7.
        MaxSession = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals

        vOpenSession = 0
        For xSession = 1 To MaxSession
            For xHeat = 1 To Comp.OssNumHeats(xSession)
                If Comp.OssHS(xSession, xHeat) = HeatStatus.Active Then
                    vOpenSession = xSession
                    Exit For
                End If
            Next xHeat
            ' The inner Exit For only leaves the heat loop, so this test is what stops the search
            ' at the first matching session.
            If vOpenSession > 0 Then Exit For
        Next xSession

        If vOpenSession = 0 Then
            ' Tie break 1 is tied to the last ordinary session.
            If TB_Exists(1) AndAlso TB_Status(1) = TBStatus.Active Then
                vOpenSession = Comp.NumSessions
            End If

            ' Checked after tie break 1, so when both are active, tie break 2 decides. Example: 4
            ' sessions, 1 semi-final and tie break 2 active give 5.
            If TB_Exists(2) AndAlso TB_Status(2) = TBStatus.Active Then
                If Comp.NumSemiFinals = 0 Then
                    vOpenSession = Comp.NumSessions
                ElseIf Comp.NumSemiFinals = 1 Then
                    vOpenSession = Comp.NumSessions + 1
                Else
                    ' With any other semi-final count, the result stays at what tie break 1 set,
                    ' or 0.
                    MsgBox("Invalied value for NumSemiFinals: " & Comp.NumSemiFinals)
                End If
            End If
        End If

    End Function

    Private Function vOpenHeat() As Integer

    End Function

    Private Function vOpenHeatHavePoints() As Integer

    End Function

    Private Function vHeatStarted(ByVal cS As Integer, _
                                  ByVal cH As Integer) As Boolean

    End Function

    Private Function vAllSessionRacesClosed() As Boolean

    End Function

    Private Function vAllSessionsClosed() As Boolean

    End Function

    Private Function vSemiFinalClosed() As Boolean

    End Function

    Private Function vSessionPopulated(ByVal cS As Integer) As Boolean

    End Function

    Private Function vSessionStarted(ByVal cS As Integer) As Boolean

    End Function

    Private Function vSessionClosed(ByVal cS As Integer) As Boolean

    End Function

    Private Function vSessionsStarted() As Boolean

    End Function

    Private Function vSemiFinalsStarted() As Boolean

    End Function

    Private Function vFinalsStarted() As Boolean

    End Function

    Private Function vFinalStarted() As Boolean()

    End Function

    Private Function vFinalStarted2nd() As Boolean()

    End Function

    Private Function vFinalFinished() As Boolean()

    End Function

    Private Function vLastRaceUpdatedInOpenHeat() As Boolean

    End Function

    Private Function vHeatOpenAllRacesClosed(ByVal cS As Integer, _
                                             ByVal cH As Integer) As Boolean

    End Function

    Private Function vHeatHasNoPoints(ByVal cS As Integer, _
                                      ByVal cH As Integer) As Boolean

    End Function

    Private Function vHeatHasSomePoints(ByVal cS As Integer, _
                                        ByVal cH As Integer) As Boolean

    End Function

    Private Function vHeatHasAllPoints(ByVal cS As Integer, _
                                      ByVal cH As Integer) As Boolean

    End Function

    Private Function RaceStatusVerified() As Boolean

    End Function

    Private Sub FindActiveHeatInfo(ByRef fUnitToReCalculate As Integer, _
                                   ByRef fFinalToReCalculated() As Boolean, _
                                   ByRef fOpenSession As Integer, _
                                   ByRef fOpenHeat As Integer, _
                                   ByRef fOpenHeatHavePoints As Boolean, _
                                   ByRef fLastRaceUpdatedInOpenHeat As Integer, _
                                   ByRef fSessionsStarted As Boolean, _
                                   ByRef fSemiFinalsStarted As Boolean, _
                                   ByRef fFinalsStarted As Boolean, _
                                   ByRef fAllSessionRacesClosed As Boolean, _
                                   ByRef fAllSessionsClosed As Boolean, _
                                   ByRef fAllSFsClosed As Boolean, _
                                   ByRef fFinalStarted() As Boolean, _
                                   ByRef fFinalStarted2nd() As Boolean, _
                                   ByRef fFinalFinished() As Boolean)


    End Sub

    Private Function HeatOpenStatus(ByVal cS As Integer, _
                                    ByVal cH As Integer) As String

    End Function

    Private Function SessionStatus(ByVal cS As Integer) As String

    End Function

    Private Function SessionStatus_OLD(ByVal cS As Integer) As String

    End Function

    Private Function FindUnitStatus() As Integer

    End Function

    ''' <summary>
    ''' Clears every Comp.OssDraw entry from StartSession through the last final, for every heat and
    ''' line. Example: StartSession = NumSessions + 1 clears only the semi-finals and finals.
    ''' </summary>
    Private Sub DeletePopulatedTPIs(ByVal StartSession As Integer)
        Dim xSession As Integer
        Dim xHeat As Integer
        Dim xLine As Integer

        For xSession = StartSession To (Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals)
            For xHeat = 1 To Comp.OssNumHeats(xSession)
                For xLine = 1 To Comp.OssNumLines(xSession, xHeat)
                    Comp.OssDraw(xSession, xHeat, xLine) = ""
                Next
            Next
        Next

        ' Saved even if StartSession is past the last session and nothing was cleared.
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub DeletePopulatedTPIs2(ByVal TbType As Integer)

    End Sub

    ''' <summary>
    ''' Resizes TPIRiderName to a new first-dimension upper bound and carries over the existing
    ''' rows.
    ''' </summary>
    Private Sub ReDimPreserve_TPIRiderName(ByRef TPIRiderName(,) As String, _
                                           ByVal NewLeftMostUpperBound As Integer)
        Dim RightMostUpperBound As Integer
        Dim zTPI As Integer
        Dim xRider As Integer
        Dim NumRider As Integer
        Dim Temp(,) As String

        ' Temp keeps the old array, because the ReDim below gives the ByRef argument a new one.
        Temp = TPIRiderName

        ' Despite its name, this is the old upper bound of the first dimension.
        ' NewLeftMostUpperBound must be at least this value, and the old second dimension must
        ' reach NumRider, or the copy fails.
        RightMostUpperBound = Temp.GetUpperBound(0)

        ' Team gives 6 riders, Pair 2 and Ind 1. Any other Comp.Type leaves NumRider at 0, so the
        ' new second dimension is 0 and no columns are copied.
        Select Case Comp.Type
            Case "Team"
                NumRider = 6
            Case "Pair"
                NumRider = 2
            Case "Ind"
                NumRider = 1
        End Select

        ReDim TPIRiderName(NewLeftMostUpperBound, NumRider)

            ' Rows and columns at index 0 are not copied. Example: an old (10, 6) Team array grown
            ' to 15 keeps rows 1 to 10, and rows 11 to 15 start as Nothing.
            For zTPI = 1 To RightMostUpperBound
                For xRider = 1 To NumRider

                    TPIRiderName(zTPI, xRider) = Temp(zTPI, xRider)
                Next
            Next
    End Sub

    ''' <summary>
    ''' Same row-preserving resize as the rider version, applied to pony names.
    ''' </summary>
    Private Sub ReDimPreserve_TPIPonyName(ByRef TPIPonyName(,) As String, _
                                         ByVal NewLeftMostUpperBound As Integer)
        Dim RightMostUpperBound As Integer
        Dim zTPI As Integer
        Dim xPony As Integer
        Dim NumPony As Integer
        Dim Temp(,) As String

        Temp = TPIPonyName

        RightMostUpperBound = Temp.GetUpperBound(0)

        Select Case Comp.Type
            Case "Team"
                NumPony = 6
            Case "Pair"
                NumPony = 2
            Case "Ind"
                NumPony = 1
        End Select

        ' The second dimension is always 6 here while only NumPony columns are copied, so for a
        ' Pair, columns 3 to 6 start as Nothing.
        ReDim TPIPonyName(NewLeftMostUpperBound, 6)

        For zTPI = 1 To RightMostUpperBound
            For xPony = 1 To NumPony

                TPIPonyName(zTPI, xPony) = Temp(zTPI, xPony)
            Next
        Next
    End Sub

#End Region

#Region " Form Methods."

    ''' <summary>
    ''' Runs only when no competition is closing, panel rebuilds are not suppressed and index 5 is
    ''' neither loading nor inactive. Index 5 is the same one used with FormIsSaved and
    ''' spFormPanelsResetCounter.
    ''' </summary>
    Private Sub frm_OSS_SizeChanged(ByVal sender As Object, _
                                    ByVal e As System.EventArgs)

        If sp_CompIsClosing Then Exit Sub
        If spSuppressRebuildOfPanels Then Exit Sub
        If sp_FormIsLoading(5) Then Exit Sub
        If sp_ActiveFormNum <> 5 Then Exit Sub

        ' "Auto" matches neither tooltip branch in ReConfigureFormPanels2, so the btn_Ctrl tooltip
        ' stays as it was.
        ReConfigureFormPanels2(False, "Auto")

        ' Done after ReConfMainPanels2 because these positions are computed from the new size of
        ' pnl_FormData.
        RePositionSessionButtonPanel()
        RePositionOSSPanel()

        If TB_Exists(1) Then RePositionTBPanel(1)
        If TB_Exists(2) Then RePositionTBPanel(2)

    End Sub

    Private Sub ReConfigureFormPanels(ByVal FirstTime As Boolean, ByVal FormDataStart As String)


        MsgBox("Do Not Use!", MsgBoxStyle.OkOnly)

    End Sub

    ''' <summary>
    ''' NewFormDataStart passes straight to ReConfMainPanels2; only "High" and "Low" also change the
    ''' btn_Ctrl tooltip.
    ''' </summary>
    Private Sub ReConfigureFormPanels2(ByVal FirstTime As Boolean, ByVal NewFormDataStart As String)
        ' Counts panel rebuilds for this form only while tpAutoTest is set.
        If tpAutoTest Then spFormPanelsResetCounter(5) += 1

        ReConfMainPanels2("frm_OSS", FirstTime, NewFormDataStart, Me, pnl_FormHeader, pnl_FormCtrl, pnl_FormData)


        '-----------------------------------------------------
        'Set the ToolTop Text on btn_Ctrl
        '-----------------------------------------------------
        If NewFormDataStart = "High" Then
            ttip_CtrlButton.SetToolTip(btn_Ctrl, ShowControlsMsgHigh())
        ElseIf NewFormDataStart = "Low" Then
            ttip_CtrlButton.SetToolTip(btn_Ctrl, ShowControlsMsgLow())
        End If

    End Sub

#End Region

#Region " All Event Handlers for the form."

    ''' <summary>
    ''' Toggles between the two layouts, using the control panel's visibility as the current state.
    ''' </summary>
    Private Sub btn_Ctrl_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                           Handles btn_Ctrl.Click
        'If the Control Panel is visible then shrink and make the Data panel visible...else vice-versa.

        If pnl_FormCtrl.Visible Then
            ExpandDataPanel()
        Else
            ExpandCtrlPanel()
        End If

    End Sub

    ''' <summary>
    ''' Clicking the header brings the control panel back, and clicking the data area or a tie-break
    ''' panel hides it again.
    ''' </summary>
    Private Sub pnl_FormHeader_Click(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                                Handles pnl_FormHeader.Click

        ExpandCtrlPanel()

    End Sub

    Private Sub pnl_FormData_Click(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) _
                              Handles pnl_FormData.Click

        ExpandDataPanel()

    End Sub

    Private Sub pnl_FormDataInfo_Click(ByVal sender As Object, _
                                       ByVal e As System.EventArgs) _
                                  Handles pnl_FormDataInfo.Click

        ExpandDataPanel()

    End Sub

    Private Sub Handler_pnl_TB_Click(ByVal Sender As Object, _
                                   ByVal e As System.EventArgs)

        ExpandDataPanel()

    End Sub

    Private Sub Handler_pnl_TB_Scroll(ByVal Sender As Object, _
                                  ByVal e As System.EventArgs)

        DumpOssControlsCoordinates()

    End Sub

    ''' <summary>
    ''' PageDown shows the control panel and PageUp shows the data panel. SuppressKeyPress stops
    ''' each handled key from also reaching the focused control.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.PageDown Then
            e.SuppressKeyPress = True
            ExpandCtrlPanel()
        End If
        If e.KeyCode = Keys.PageUp Then
            e.SuppressKeyPress = True
            ExpandDataPanel()
        End If

        If e.KeyCode = Keys.F1 Then      'HELP
            e.SuppressKeyPress = True
            MsgBox("F5 = View Preliminary Results.")

        End If

        ' The F1 help message lists this key.
        If e.KeyCode = Keys.F5 Then      'F5 = View Preliminary Results.
            e.SuppressKeyPress = True
            ViewResults()
        End If

    End Sub

#End Region

#Region " Subroutines to control the form and the Data Panels."

    ''' <summary>
    ''' Places pnl_FormDataInfo under the button strip with one margin on every side. Example:
    ''' margin 5, strip height 60 and a 400 x 300 data panel give location (5, 70), width 390 and
    ''' height 225, so the panel ends 5 pixels above the bottom.
    ''' </summary>
    Private Sub RePositionOSSPanel()

        pnl_FormDataInfo.Location = New Point(spPanelDataMargin, _
                                                  spPanelDataMargin + _
                                                  pnl_FormDataButtons.Size.Height + _
                                                  spPanelDataMargin)

        pnl_FormDataInfo.Width = pnl_FormData.Size.Width - (2 * spPanelDataMargin)

        pnl_FormDataInfo.Height = (pnl_FormData.Size.Height - spPanelDataMargin) - _
                                      pnl_FormDataButtons.Size.Height - _
                                      spPanelDataMargin - _
                                      spPanelDataMargin
    End Sub

    ''' <summary>
    ''' Uses the same geometry as RePositionOSSPanel, so each tie-break panel covers exactly the
    ''' area of pnl_FormDataInfo. pnl_TB must hold the index passed in.
    ''' </summary>
    Private Sub RePositionTBPanel(ByVal xPanel As Integer)

        pnl_TB(xPanel).Location = New Point(spPanelDataMargin, _
                                            spPanelDataMargin + _
                                            pnl_FormDataButtons.Size.Height + _
                                            spPanelDataMargin)

        pnl_TB(xPanel).Width = pnl_FormData.Size.Width - (2 * spPanelDataMargin)

        pnl_TB(xPanel).Height = (pnl_FormData.Size.Height - spPanelDataMargin) - _
        pnl_FormDataButtons.Size.Height - _
        spPanelDataMargin - _
        spPanelDataMargin

    End Sub

    ''' <summary>
    ''' Shows the control panel and then rebuilds in "Low" mode. The inner panels are repositioned
    ''' afterwards so they fit the smaller data area.
    ''' </summary>
    Private Sub ExpandCtrlPanel()
        pnl_FormCtrl.Visible = True

        ReConfigureFormPanels2(False, "Low")

        RePositionOSSPanel()
        If TB_Exists(1) Then RePositionTBPanel(1)
        If TB_Exists(2) Then RePositionTBPanel(2)
        pnl_FormDataInfo.Refresh()
        PosFirstFree()

        DumpOssControlsCoordinates()
    End Sub

    Private Sub ExpandDataPanel()

        ' Nothing happens while index 5 of Comp.FormIsSaved is False, so the control panel stays
        ' visible until the form is saved.
        If Comp.FormIsSaved(5) = False Then Exit Sub

        pnl_FormCtrl.Visible = False
        btn_Ctrl.Text = txtComT004

        ReConfigureFormPanels2(False, "High")

        RePositionOSSPanel()
        If TB_Exists(1) Then RePositionTBPanel(1)
        If TB_Exists(2) Then RePositionTBPanel(2)
        pnl_FormDataInfo.Refresh()
        PosFirstFree()

        DumpOssControlsCoordinates()

    End Sub

#End Region

#Region " General Subroutines."

    ''' <summary>
    ''' Each call rebuilds the strip from scratch, so it is safe to call again after the number of
    ''' sessions or heats changes.
    ''' </summary>
    Private Sub CreateSessionButtonPanel()
        '*****************************************************************************************
        'DESCRIPTION:   Dynamically create an array of buttons, one for each Session and place 
        '               these buttons on to pnl_FormDataButtons.
        '               These buttons will include a button for each heat used.

        Dim IniColumnLeftSession As Integer
        Dim IniColumnLeftHeat As Integer
        Dim IniRowTop As Integer
        Dim list As ArrayList

        Dim pCtrl As Control

        Dim Session As Integer
        Dim Heat As Integer

        IniRowTop = 0
        IniColumnLeftSession = 0
        IniColumnLeftHeat = 0

        'Dimension the size of the array to the number of sessions.
        ReDim btn_Session(MaxUsedSessions)
        ' TotNumSessions must not exceed MaxUsedSessions, since the loops below index these arrays
        ' up to TotNumSessions.
        ReDim btn_Heat(MaxUsedSessions, MaxUsedHeats)

        '----------------------------------------------------------------------
        'Remove and dispose of any existing buttons previously created.
        '----------------------------------------------------------------------
        ' Store a reference to each control that 
        ' that you are about to remove.
        list = New ArrayList

        ' The controls are copied to a list first, because removing them while enumerating
        ' pnl_FormDataButtons.Controls itself would change that collection during the loop.
        For Each pCtrl In pnl_FormDataButtons.Controls
            list.Add(pCtrl)
        Next
        For Each pCtrl In list
            pnl_FormDataButtons.Controls.Remove(pCtrl)
            ' Disposing releases the window handles of the discarded buttons, and with them the
            ' handlers wired to them.
            pCtrl.Dispose()
        Next

        pnl_FormDataButtons.BorderStyle = BorderStyle.FixedSingle
        pnl_FormDataButtons.BackColor = spFormDataHeaderBackColour

        ' Session buttons are named "1", "2" and so on, are hidden, and step 10 pixels to the
        ' right along the top row.
        For Session = 1 To TotNumSessions

            IniColumnLeftSession += 10

            btn_Session(Session) = New Button
            btn_Session(Session).Name = CStr(Session)
            btn_Session(Session).Visible = False
            btn_Session(Session).Location = New Point(IniColumnLeftSession, _
                                                         IniRowTop)
            'Wire-Up the Click and KeyDown Event Handlers...this is unique to frm_OSS.
            AddHandler btn_Session(Session).Click, AddressOf Handler_btn_Session_Click
            AddHandler btn_Session(Session).KeyDown, AddressOf Handler_btn_Session_KeyDown

            pnl_FormDataButtons.Controls.Add(btn_Session(Session))
        Next

        '-----------------------------------------------------------------------------------
        'Add one button, representing a Heat for each possible Heat within a Session.
        'This must be done so that we can easily manipulate the text on the Heat buttons.
        '-----------------------------------------------------------------------------------
        IniRowTop += 10
        ' A button exists for every heat up to MaxUsedHeats, even where a session uses fewer
        ' heats, so later code can address any (session, heat) pair.
        For Session = 1 To TotNumSessions
            For Heat = 1 To MaxUsedHeats

                IniColumnLeftSession += 10
                ' IniColumnLeftHeat is not reset per session, so x keeps growing. Example: with
                ' MaxUsedHeats = 4, session 2 heat 1 sits at x = 50.
                IniColumnLeftHeat += 10

                btn_Heat(Session, Heat) = New Button
                ' Names take the form "session.heat", e.g. "2.3".
                btn_Heat(Session, Heat).Name = CStr(Session) & "." & CStr(Heat)
                btn_Heat(Session, Heat).Visible = False
                btn_Heat(Session, Heat).Location = New Point(IniColumnLeftHeat, _
                                                                IniRowTop)
                AddHandler btn_Heat(Session, Heat).Click, AddressOf Handler_btn_Heat_Click
                ' A right-click raises MouseUp, and only the right button is passed on to the
                ' right-click handler; left clicks go to Handler_btn_Heat_Click.
                AddHandler btn_Heat(Session, Heat).MouseUp, Sub(s, e) If e.Button = MouseButtons.Right Then Handler_btn_Heat_RightClick(s, e)

                pnl_FormDataButtons.Controls.Add(btn_Heat(Session, Heat))
            Next
        Next

        '---------------------------------------------------------------------
        'Now add the extra Tie-Break Sessions for Semi-Finals and/or Finals.
        '---------------------------------------------------------------------
        btn_TBsBeforeSemiFinals = New Button
        ' Both tie-break buttons start hidden at the default location, 50 x 50, in
        ' ColorButtonPanelNotViewed.
        btn_TBsBeforeSemiFinals.Text = "Tie Break 1"
        btn_TBsBeforeSemiFinals.Size = New Size(50, 50)
        btn_TBsBeforeSemiFinals.BackColor = ColorButtonPanelNotViewed
        btn_TBsBeforeSemiFinals.Visible = False
        AddHandler btn_TBsBeforeSemiFinals.Click, AddressOf Handler_btn_TBSession_Click

        pnl_FormDataButtons.Controls.Add(btn_TBsBeforeSemiFinals)

        btn_TBsBeforeFinals = New Button
        btn_TBsBeforeFinals.Text = "Tie Break 2"
        btn_TBsBeforeFinals.Size = New Size(50, 50)
        btn_TBsBeforeFinals.BackColor = ColorButtonPanelNotViewed
        btn_TBsBeforeFinals.Visible = False
        ' Tie break 2 is wired to Handler_btn_TBSemiFinal_Click, while tie break 1 uses
        ' Handler_btn_TBSession_Click.
        AddHandler btn_TBsBeforeFinals.Click, AddressOf Handler_btn_TBSemiFinal_Click

        pnl_FormDataButtons.Controls.Add(btn_TBsBeforeFinals)

    End Sub


#End Region

End Class
