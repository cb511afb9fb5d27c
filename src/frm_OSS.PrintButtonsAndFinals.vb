' Enables the print, upload and settings controls of frm_OSS for the session index being handled,
' and rebuilds race and line settings for semi-finals and finals. EnablePrintButtons reads how
' M3b.Comp classifies a session (session, semi-final, final, last session) and only ever switches
' controls on, so each call adds to what earlier calls enabled. ConfigureOssArrays2 fills heats
' that have no races by copying from an earlier heat, refills the hat-colour dictionaries from the
' predefined sequences in M12 and blanks heats beyond each session's heat count.
' PrepareLowerFinals appends a B-final heat and lower-final heats to one session and writes the
' competition file. Several other methods show a message and then stop the application with End.
Imports System.Drawing.Printing
Imports GemBox.Spreadsheet
Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns controls on in groups for session index S; with Initialize True only the "All" and
    ''' session-level groups come on. No line here sets Enabled to False, so a control enabled by an
    ''' earlier call stays enabled.
    ''' </summary>
    Private Sub EnablePrintButtons(ByVal S As Integer, ByVal H As Integer, ByVal Initialize As Boolean)
        ' These controls come on in every case, whatever S and Initialize are.
        btn_Ctrl.Enabled = True
        gbox_PrintPreRes.Enabled = True
        lbl_PrintSession1.Enabled = True
        lbl_PrintSession2.Enabled = True
        lbl_PrintSession3.Enabled = True
        lbl_PrintSession4.Enabled = True
        lbl_PrintSemiFinal.Enabled = True
        lbl_PrintFinals1.Enabled = True
        lbl_PrintFinalsAll.Enabled = True

        'session can be printed when first page has been created
        'semi-final page can be printed when both Session pages for this session have been created
        'once a page can be printed, the Session, Semi Final or Final buttons can be enabled
        If Not Initialize Then
            ' Session buttons are cumulative: a session S enables the print buttons for sessions 1
            ' through S. For example, S = 3 enables Session1, Session2 and Session3 plus Upload.
            ' An S outside 1 to 4 enables no session button here.
            If M3b.Comp.isSession(S) Then
                If S = 1 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_Upload.Enabled = True
                End If
                If S = 2 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_Upload.Enabled = True
                End If
                If S = 3 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                    btn_Upload.Enabled = True
                End If
                If S = 4 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                    btn_PrintSession4.Enabled = True
                    btn_Upload.Enabled = True
                End If
            ElseIf M3b.Comp.isSemiFinal(S) Then
                ' For a semi-final the session buttons follow NumSessions rather than S, so with
                ' NumSessions = 2 buttons 1 and 2 come on, together with the semi-final button
                ' below.
                If M3b.Comp.NumSessions = 1 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                End If
                If M3b.Comp.NumSessions = 2 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                End If
                If M3b.Comp.NumSessions = 3 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                End If
                If M3b.Comp.NumSessions = 4 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                    btn_PrintSession4.Enabled = True
                End If
                btn_PrintSemiFinal.Enabled = True
                btn_Upload.Enabled = True
            ElseIf M3b.Comp.isFinal(S) Then
                ' A final enables the same session and semi-final buttons as a semi-final, then
                ' the final buttons chosen below.
                If M3b.Comp.NumSessions = 1 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                End If
                If M3b.Comp.NumSessions = 2 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                End If
                If M3b.Comp.NumSessions = 3 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                End If
                If M3b.Comp.NumSessions = 4 Then
                    gbox_PrintPreRes.Enabled = True
                    btn_PrintSession1.Enabled = True
                    btn_PrintSession2.Enabled = True
                    btn_PrintSession3.Enabled = True
                    btn_PrintSession4.Enabled = True
                End If
                btn_PrintSemiFinal.Enabled = True
                btn_Upload.Enabled = True

                ' With a single final only Finals1 is enabled. With a double final, the first
                ' final enables Finals1 and the second enables both Finals1 and FinalsAll.
                If Not M3b.Comp.hasDoubleFinal Then 'if only 1 Finals
                    If M3b.Comp.isFinal(S) Then
                        btn_PrintFinals1.Enabled = True
                    End If
                Else
                    If M3b.Comp.isFirstDblFinal(S) Then
                        If M3b.Comp.isFirstDblFinal(S) Then btn_PrintFinals1.Enabled = True
                    ElseIf M3b.Comp.isSecondDblFinal(S) Then
                        btn_PrintFinals1.Enabled = True
                        btn_PrintFinalsAll.Enabled = True
                    End If
                End If
            End If

            ' Individual end results are checked separately from the session, semi-final and final
            ' branches, so a session of any kind can enable this button.
            If M3b.Comp.isEF(S) Then
                btn_PrintIndividualEndResults.Enabled = True
            End If
        End If
        ' Initialize shows and enables PSSAll without testing S. Otherwise the semi-final and
        ' final "only" buttons open from the last session onward.
        If Initialize Then
            gbox_PrintPSS.Enabled = True
            btn_PrintPSSAll.Enabled = True
            btn_PrintPSSAll.Visible = True
        ElseIf M3b.Comp.isSession(S) Then
            gbox_PrintPSS.Enabled = True
            btn_PrintPSSAll.Enabled = True
            ' At the last session, a competition with one semi-final enables the semi-finals
            ' button, and the finals button only when LowerFinals is set. Any other NumSemiFinals
            ' value enables the finals button directly.
            If M3b.Comp.isLastSession(S) Then
                If M3b.Comp.NumSemiFinals = 1 Then
                    btn_PrintPSSSemiFinalsOnly.Enabled = True
                    If M3b.Comp.LowerFinals Then
                        btn_PrintPSSFinalsOnly.Enabled = True
                    End If
                Else
                    btn_PrintPSSFinalsOnly.Enabled = True
                End If
            End If
        ElseIf M3b.Comp.isSemiFinal(S) Then
            gbox_PrintPSS.Enabled = True
            btn_PrintPSSAll.Enabled = True
            btn_PrintPSSSemiFinalsOnly.Enabled = True
            btn_PrintPSSFinalsOnly.Enabled = True
        ElseIf M3b.Comp.isFinal(S) Then
            gbox_PrintPSS.Enabled = True
            btn_PrintPSSAll.Enabled = True
            btn_PrintPSSSemiFinalsOnly.Enabled = True
            btn_PrintPSSFinalsOnly.Enabled = True
        End If

        ' The group box is always enabled, but the PDF and Excel buttons need a non-initial call
        ' on the last overall session.
        gbox_PrintAllResults.Enabled = True
        If Not Initialize AndAlso M3b.Comp.isLastOverallSession(S) Then
            btn_PrintAllResultsPDF.Enabled = True
            btn_PrintAllResultsExcel.Enabled = True
        End If
        ' The option checkboxes are the complement of the export buttons: they are enabled only
        ' for a non-initial call on a session that is not the last overall one. With Initialize
        ' True, neither set is enabled.
        If Not Initialize AndAlso Not M3b.Comp.isLastOverallSession(S) Then
            pnl_ChBoxes.Enabled = True
            chbox_TotalsOnly.Enabled = True
            chbox_PosMode.Enabled = True
            chbox_CountBack.Enabled = True
            chbox_AutoUploadCurHeat.Enabled = True
            chbox_AssistLiveStream.Enabled = True
            chbox_OSSTestMode.Enabled = True
        End If

        ' Additional heat info follows exactly the same session, last-session and semi-final/final
        ' rules as the PSS group above.
        If Initialize Then
            gbox_PrintAddHeatInfo.Enabled = True
            btn_PrintAddInfoSessions.Enabled = True
        ElseIf M3b.Comp.isSession(S) Then
            gbox_PrintAddHeatInfo.Enabled = True
            btn_PrintAddInfoSessions.Enabled = True
            If M3b.Comp.isLastSession(S) Then
                If M3b.Comp.NumSemiFinals = 1 Then
                    btn_PrintAddInfoSemiFinals.Enabled = True
                    If M3b.Comp.LowerFinals Then
                        btn_PrintAddInfoFinals.Enabled = True
                    End If
                Else
                    btn_PrintAddInfoFinals.Enabled = True
                End If
            End If
        ElseIf M3b.Comp.isSemiFinal(S) Then
            gbox_PrintAddHeatInfo.Enabled = True
            btn_PrintAddInfoSessions.Enabled = True
            btn_PrintAddInfoSemiFinals.Enabled = True
            btn_PrintAddInfoFinals.Enabled = True
        ElseIf M3b.Comp.isFinal(S) Then
            gbox_PrintAddHeatInfo.Enabled = True
            btn_PrintAddInfoSessions.Enabled = True
            btn_PrintAddInfoSemiFinals.Enabled = True
            btn_PrintAddInfoFinals.Enabled = True
        End If

        ' These controls are enabled unconditionally at the end, including during initialisation.
        btn_CloseHeat.Enabled = True
        btn_SortHeat.Enabled = True
        pnl_Buttons.Enabled = True
        btn_DeleteAll.Enabled = True
        btn_TestUpload.Enabled = True
        btn_ChangeOSS.Enabled = True
        btn_WriterHelp.Enabled = True
        btn_ConfHatColor.Enabled = True
    End Sub

    Private Sub InitialMsg()
    End Sub

    Private Sub RePopulateColourRiderPony(ByVal S As Integer)
    End Sub

    Private Sub CreateGroupboxHeatLinesFinals()
        ' The End statement runs whether or not the message is shown, and it terminates the whole
        ' application, so no caller returns from this method.
        If M12.tpAutoTest Then MsgBox("Do not use CreateGroupboxHeatLinesFinals")
        End
    End Sub

    Private Sub btn_AddFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_AddFinal.Click
    End Sub

    Private Sub btn_GenerateOSS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_GenerateOSS.Click
        ' Clicking this button ends the application through End; the message appears only when
        ' M12.tpAutoTest is set.
        If M12.tpAutoTest Then MsgBox("Do not use btn_GenerateOSS.")
        End
    End Sub

    Private Sub btn_FinaleLines_Click_OLD2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The message blocks until dismissed, then End terminates the application.
        MsgBox("DO NOT USE!!!")
        End
        'end intentional
    End Sub

    Private Sub FinalLines()
        ' End terminates the application right after the message, so none of the following
        ' statements run.
        MsgBox("Do Not Use")
        End
        'end intentional
        'create Final letter for each given final session
        If M3b.Comp.NumFinals > 0 Then
            ReCreateFinalLetters(M3b.Comp.FirstFinal) 'happens when NumLines are deleted or added
        End If

        M3b.Comp.ClearDict("OSSTPIHatColName")
        M3b.Comp.ClearDict("OSSTPIHatColShortCode")
        M3b.Comp.ClearDict("OSSTPIHatColor")
        For h As Integer = 1 To MaxUsedLines
            M3b.Comp.OSSTPIHatColName(h) = M12.spPreDefHatColSeqName(h)
            M3b.Comp.OSSTPIHatColShortCode(h) = M12.spPreDefHatColSeqShortCode(h)
            M3b.Comp.OSSTPIHatColor(h) = M12.spPreDefHatColSeqColour(h)
        Next
        CreateSessionButtonPanel()          'Create New Buttons
        RePositionSessionButtonPanel()
        If FirstTimeLoad Then   'FirstTimeLoad is true when OSS loaded for the first time, not repeatedly
            M3b.Comp.ClearDict("OssRRE")
            M3b.Comp.ClearDict("OssTRRE")
            M3b.Comp.ClearDict("OssRRS")
            M3b.Comp.ClearDict("OssPP")
            M3b.Comp.ClearDict("OssUsePP")
            M3b.Comp.ClearDict("OssTotal")
            M3b.Comp.ClearDict("OssCF")
            M3b.Comp.ClearDict("OssGT")
            M3b.Comp.ClearDict("OssPos")
            M3b.Comp.ClearDict("TBeFGroup") 'rider (group of) of a lane
            M3b.Comp.ClearDict("TBeFPos")
            M3b.Comp.ClearDict("OssHS")
            M3b.Comp.OssHS(1, 1) = M14.HeatStatus.Active
            M3b.Comp.ClearDict("OssRS")
            M3b.Comp.OssRS(1, 1, 1) = M14.RaceStatus.Open
            If M3b.Comp.NumSemiFinals = 1 Then
                For h As Integer = 1 To M3b.Comp.OssNumHeats(M3b.Comp.FirstSemiFinal)   'ConSemifinal ONLY FOR 1 Sem not managed

                    If M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = 0 Then 'all Races of Semifinal = all Races of Semifinal Heat 1
                        M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, 1)
                        For r As Integer = 1 To M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h)
                            M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, h, r) = M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, 1, r)
                        Next
                    End If
                Next
            End If
            For cs As Integer = M3b.Comp.FirstFinal To M3b.Comp.LastFinal   'each Final
                For c As Integer = 1 To M3b.Comp.OssNumHeats(cs)
                    If M3b.Comp.OsxNumRaces(cs, c) = 0 Then
                        If M3b.Comp.OssNumHeats(cs) > 3 Then
                            M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 2)
                            For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                                M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 2, r)
                            Next
                        Else
                            M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 1)
                            For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                                M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 1, r)
                            Next
                        End If
                    End If
                Next
            Next
            M3b.Comp.ClearDict("OSSTPICustomID")
            Select Case M3b.Comp.Type
                Case "Ind"
                Case "Pair"
                Case "Team"
            End Select
            M3b.Comp.ClearDict("TBeF")
        End If
        CreateOSSPanel()
        If FirstTimeLoad Then ConfigureOssSwitches(False, False)
        If tpAutoTest Then btn_PrintAllResultsExcel.Enabled = True    'TEST
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub ConfigureOssArrays()
        ' End terminates the application right after the message, so none of the following
        ' statements run.
        MsgBox("DO NOT USE!!!")
        End
        M3b.Comp.ClearDict("OssRRE")
        M3b.Comp.ClearDict("OssRRS")
        M3b.Comp.ClearDict("OssTRRE")
        M3b.Comp.ClearDict("OssUsePP")
        M3b.Comp.ClearDict("OssPP")
        M3b.Comp.ClearDict("OssTotal")
        M3b.Comp.ClearDict("OssCF")
        M3b.Comp.ClearDict("OssGT")
        M3b.Comp.ClearDict("OssPos")
        M3b.Comp.ClearDict("TBeFGroup") 'rider (group of) of a lane
        M3b.Comp.ClearDict("TBeFPos")
        M3b.Comp.ClearDict("OssHS")
        M3b.Comp.OssHS(1, 1) = M14.HeatStatus.Active
        M3b.Comp.ClearDict("OssRS")
        M3b.Comp.OssRS(1, 1, 1) = M14.RaceStatus.Open
        If M3b.Comp.NumSemiFinals = 1 Then
            For h As Integer = 1 To M3b.Comp.OssNumHeats(M3b.Comp.FirstSemiFinal)   'ConSemifinal ONLY FOR 1 Sem not managed

                If M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = 0 Then 'all Races of Semifinal = all Races of Semifinal Heat 1
                    M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, 1)
                    For r As Integer = 1 To M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h)
                        M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, h, r) = M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, 1, r)
                    Next
                End If
            Next
        End If
        For cs As Integer = M3b.Comp.FirstFinal To M3b.Comp.LastFinal   'each Final
            For c As Integer = 1 To M3b.Comp.OssNumHeats(cs)
                If M3b.Comp.OsxNumRaces(cs, c) = 0 Then
                    If M3b.Comp.OssNumHeats(cs) > 3 Then
                        M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 2)
                        For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                            M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 2, r)
                        Next
                    Else
                        M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 1)
                        For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                            M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 1, r)
                        Next
                    End If
                End If
            Next
        Next
        M3b.Comp.ClearDict("OSSTPICustomID")
        Select Case M3b.Comp.Type
            Case "Ind"
            Case "Pair"
            Case "Team"
        End Select
        M3b.Comp.ClearDict("TBeF")
        M3b.Comp.ClearDict("OSSTPIHatColName")
        M3b.Comp.ClearDict("OSSTPIHatColShortCode")
        M3b.Comp.ClearDict("OSSTPIHatColor")
        For h As Integer = 1 To MaxUsedLines
            M3b.Comp.OSSTPIHatColName(h) = M12.spPreDefHatColSeqName(h)
            M3b.Comp.OSSTPIHatColShortCode(h) = M12.spPreDefHatColSeqShortCode(h)
            M3b.Comp.OSSTPIHatColor(h) = M12.spPreDefHatColSeqColour(h)
        Next

    End Sub

    ''' <summary>
    ''' Completes race settings after semi-final or final heats have been added. Empty heats get
    ''' races copied from an earlier heat, the hat-colour tables are rebuilt, and stale settings
    ''' above each session's heat count are blanked.
    ''' </summary>
    Private Sub ConfigureOssArrays2()
        ' Only on first load is heat 1 of session 1 marked active and its race 1 open; a reload
        ' keeps the stored statuses.
        If FirstTimeLoad Then M3b.Comp.OssHS(1, 1) = M14.HeatStatus.Active
        If FirstTimeLoad Then M3b.Comp.OssRS(1, 1, 1) = M14.RaceStatus.Open
        ' Reused as a flag in two passes: set when any semi-final heat was filled, then reset and
        ' set again when any final heat was filled, so each message reports its own group.
        Dim AllSessionsCreated As Boolean = False
        If M3b.Comp.NumSemiFinals = 1 Then
            ' This applies only when there is exactly one semi-final. Every heat with zero races
            ' receives heat 1's race count and race names.
            For h As Integer = 1 To M3b.Comp.OssNumHeats(M3b.Comp.FirstSemiFinal)   'ConSemifinal ONLY FOR 1 Sem not managed

                ' If heat 1 itself has zero races, the copy gives zero races but the flag is still
                ' set, so the message still appears.
                If M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = 0 Then
                    AllSessionsCreated = True
                    'all Races of Semifinal = all Races of Semifinal Heat 1
                    M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, 1)
                    For r As Integer = 1 To M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h)
                        M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, h, r) = M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, 1, r)
                    Next
                End If
            Next
            ' The user is asked to check race names because copied heats repeat heat 1's names.
            If AllSessionsCreated Then MessageBox.Show("New Semis added. Check the racenames.", "New Semi-Finals Added", MessageBoxButtons.OK)
        End If
        AllSessionsCreated = False
        ' Heats are visited in ascending order, so a run of empty heats chains copies. If heat 2
        ' has 3 races and heats 3 and 4 are empty, heat 3 copies heat 2 and heat 4 then copies the
        ' just-filled heat 3, giving both 3 races.
        For cs As Integer = M3b.Comp.FirstFinal To M3b.Comp.LastFinal   'each Final
            For c As Integer = 1 To M3b.Comp.OssNumHeats(cs)
                If M3b.Comp.OsxNumRaces(cs, c) = 0 Then
                    AllSessionsCreated = True
                    'in between Heats use the Race Settings of the Heat before it
                    M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, c - 1)
                    For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                        M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, c - 1, r)
                    Next
                End If
            Next
        Next
        If AllSessionsCreated Then MessageBox.Show("New finals added. Check the racenames.", "New Finals Added", MessageBoxButtons.OK)
        Select Case M3b.Comp.Type
            Case "Ind"
            Case "Pair"
            Case "Team"
        End Select
        ' The hat-colour dictionaries are cleared before refilling, so no entry above MaxUsedLines
        ' survives. Line h takes entry h of each predefined sequence.
        M3b.Comp.ClearDict("TBeF")
        M3b.Comp.ClearDict("OSSTPIHatColName")
        M3b.Comp.ClearDict("OSSTPIHatColShortCode")
        M3b.Comp.ClearDict("OSSTPIHatColor")
        For h As Integer = 1 To MaxUsedLines
            M3b.Comp.OSSTPIHatColName(h) = M12.spPreDefHatColSeqName(h)
            M3b.Comp.OSSTPIHatColShortCode(h) = M12.spPreDefHatColSeqShortCode(h)
            M3b.Comp.OSSTPIHatColor(h) = M12.spPreDefHatColSeqColour(h)
        Next
        'clear the race settings of all heats beyond the used number of heats
        For c As Integer = 1 To M3b.Comp.LastFinal
            ' For each session up to LastFinal, heats from OssNumHeats(c) + 1 to MaxUsedHeats are
            ' reset. A session with 3 heats has heats 4 and up cleared; if OssNumHeats(c) is at
            ' least MaxUsedHeats the loop does nothing.
            For h As Integer = M3b.Comp.OssNumHeats(c) + 1 To MaxUsedHeats
                M3b.Comp.OsxNumRaces(c, h) = 0

                ' Every race slot up to MaxUsedRaces is blanked, not only those counted before, so
                ' no leftover names remain in a cleared heat.
                For r As Integer = 1 To MaxUsedRaces
                    M3b.Comp.OsxRaces(c, h, r) = ""
                Next


            Next
        Next
    End Sub

    Private Sub ResetFinals()
        ' End terminates the application right after the message, so none of the following
        ' statements run.
        MsgBox("DO NOT USE!!!")
        End
        If M3b.Comp.NumSemiFinals = 1 Then
            For h As Integer = 1 To M3b.Comp.OssNumHeats(M3b.Comp.FirstSemiFinal)   'ConSemifinal ONLY FOR 1 Sem not managed

                If M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = 0 Then 'all Races of Semifinal = all Races of Semifinal Heat 1
                    M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h) = M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, 1)
                    For r As Integer = 1 To M3b.Comp.OsxNumRaces(M3b.Comp.FirstSemiFinal, h)
                        M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, h, r) = M3b.Comp.OsxRaces(M3b.Comp.FirstSemiFinal, 1, r)
                    Next
                End If
            Next
        End If
        For cs As Integer = M3b.Comp.FirstFinal To M3b.Comp.LastFinal   'each Final
            For c As Integer = 1 To M3b.Comp.OssNumHeats(cs)
                If M3b.Comp.OsxNumRaces(cs, c) = 0 Then
                    If M3b.Comp.OssNumHeats(cs) > 3 Then
                        M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 2)
                        For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                            M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 2, r)
                        Next
                    Else
                        M3b.Comp.OsxNumRaces(cs, c) = M3b.Comp.OsxNumRaces(cs, 1)
                        For r = 1 To M3b.Comp.OsxNumRaces(cs, c)
                            M3b.Comp.OsxRaces(cs, c, r) = M3b.Comp.OsxRaces(cs, 1, r)
                        Next
                    End If
                End If
            Next
        Next
        Select Case M3b.Comp.Type
            Case "Ind"
            Case "Pair"
            Case "Team"
        End Select
        M3b.Comp.ClearDict("TBeF")
        M3b.Comp.ClearDict("OSSTPIHatColName")
        M3b.Comp.ClearDict("OSSTPIHatColShortCode")
        M3b.Comp.ClearDict("OSSTPIHatColor")
        For h As Integer = 1 To MaxUsedLines
            M3b.Comp.OSSTPIHatColName(h) = M12.spPreDefHatColSeqName(h)
            M3b.Comp.OSSTPIHatColShortCode(h) = M12.spPreDefHatColSeqShortCode(h)
            M3b.Comp.OSSTPIHatColor(h) = M12.spPreDefHatColSeqColour(h)
        Next


        WriteCompFile(sp_CompFileName)

        CreateSessionButtonPanel()          'Create New Buttons
        RePositionSessionButtonPanel()
        LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
    End Sub

    ''' <summary>
    ''' Appends a B-final heat and then lower-final heats to session LFirst, splitting the
    ''' competitors not taken by the semi-final into heats no larger than heat 1 of session
    ''' NumSessions. The heat count grows on every call, because new heats are added after whatever
    ''' OssNumHeats(LFirst) already holds.
    ''' </summary>
    Private Sub PrepareLowerFinals()
        ' The index sits two past the last numbered session; with NumSessions = 3, heats are added
        ' to session 5.
        Dim LFirst As Integer = M3b.Comp.NumSessions + 1 + 1
        Dim NeedPassingComp As Boolean
        Dim CoupSize As Integer
        Dim h As Integer
        Dim fr As Integer 'free places in finals
        Dim sf2com As Integer
        Dim s As Integer
        ' Line count of heat 1 of the first final; it is subtracted from the semi-final field to
        ' size the B-final.
        s = M3b.Comp.OssNumLines(M3b.Comp.FirstFinal, 1)
        Dim NumInFinal As Integer
        Dim NumSFcomp As Integer
        Dim NumCompLastSession As Integer
        ' Competitors left after the semi-final's share of the last session's total go to the
        ' lower finals. With 40 in the last session and 16 in the semi-final, NumInFinal = 24.
        NumSFcomp = M3b.Comp.OssNumTPI(M3b.Comp.FirstSemiFinal)
        NumInFinal = M3b.Comp.OssNumTPI(M3b.Comp.LastSession) - NumSFcomp  'rest goes into finals
        CoupSize = M3b.Comp.OssNumTPI(M3b.Comp.LastSession)
        M3b.Comp.NumUpperFinals = 1
        ' The first final's heat 2 takes the same line count as the first semi-final's heat 2.
        M3b.Comp.OssNumLines(M3b.Comp.FirstFinal, 2) = M3b.Comp.OssNumLines(M3b.Comp.FirstSemiFinal, 2)
        ' The size of heat 1 of the last numbered session caps each lower-final heat.
        NumCompLastSession = M3b.Comp.OssNumLines(M3b.Comp.NumSessions, 1)
        NeedPassingComp = False
        fr = 0 'Available free places in finals
        sf2com = NumInFinal  'Number of Competitors still to be placed in lower finals
        h = M3b.Comp.NumUpperFinals + 1 + 1
        If sf2com > 0 Then NeedPassingComp = True
        ' The B-final is the next free heat of LFirst. With one existing heat it becomes heat 2,
        ' and NumSFcomp = 16 with s = 8 gives it 8 lines.
        M3b.Comp.B_FinalNum = M3b.Comp.OssNumHeats(LFirst) + 1
        M3b.Comp.OssNumHeats(LFirst) += 1
        M3b.Comp.OssNumLines(LFirst, M3b.Comp.B_FinalNum) = NumSFcomp - s
        ' The loop runs only when competitors remain to be placed. A zero or negative NumInFinal
        ' leaves NeedPassingComp False and adds no lower-final heats.
        While NeedPassingComp
            M3b.Comp.OssNumHeats(LFirst) += 1
            h = M3b.Comp.OssNumHeats(LFirst)
            ' Each new heat takes a full NumCompLastSession lines, or the remainder when fewer are
            ' left. With 20 to place and 8 per heat, three heats get 8, 8 and 4 lines.
            If sf2com < NumCompLastSession Then
                M3b.Comp.OssNumLines(LFirst, h) = sf2com
                sf2com = 0
            Else
                M3b.Comp.OssNumLines(LFirst, h) = NumCompLastSession
                sf2com -= NumCompLastSession
            End If
            ' The heat number minus the upper finals and the B-final gives the lower-final count.
            ' In the example, heats 3 to 5 yield NumLowerFinals = 3.
            M3b.Comp.NumLowerFinals = h - (M3b.Comp.NumUpperFinals + 1)
            If sf2com = 0 Then NeedPassingComp = False
        End While
        ' The new heat counts and line counts are saved to the competition file once all heats are
        ' added.
        WriteCompFile(sp_CompFileName)
    End Sub

End Class
