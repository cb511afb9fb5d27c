' Drives the competition results form: when the form is first shown it restores the session and
' heat screen, and the other routines lay out and label its print controls. The Shown handler does
' work only while LoadInProgres is set. On the first load of a competition with finals it asks the
' user to confirm the semi-final and final setup, and it closes the form if that is not confirmed.
' Otherwise it builds the session button panel and the OSS panel, writes the competition file and
' then chooses one heat to load from the heat statuses in Comp. DefinePrintBoxes places the print
' group boxes in three rows, and each box is sized by a running count of the buttons it shows.
' ReSetCtrlButtons returns the form to a state where little more than btn_Ctrl and the confirm
' button can be used.
Imports ZalvaRel.M3
Imports ZalvaRel.M3b
Imports ZalvaRel.M4
Imports ZalvaRel.M4x
Imports ZalvaRel.M11
Imports ZalvaRel.M12
Imports ZalvaRel.M14
Imports ZalvaRel.M15

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    Private Sub frm_OSS_Shown(sender As Object, e As System.EventArgs)
        Me.ControlBox = False  ' Must explicity disable the ControlBox or the system menu will call the Close command

        ' Need following 2 lines to avoid different problems in different systems.
        Me.WindowState = FormWindowState.Minimized
        Me.WindowState = FormWindowState.Maximized

        ' Index 5 is the same number the Activated handler writes into sp_ActiveFormNum, so this
        ' clears the loading flag that belongs to this form.
        sp_FormIsLoading(5) = False

        ' WM_SETREDRAW with a nonzero wParam turns drawing back on for the MDI client, and the
        ' Refresh then repaints everything that changed while drawing was off.
        SendMessage(MyMdiClient.Handle, WM_SETREDRAW, -1, 0)
        MyMdiClient.Refresh()

        ' And does not short-circuit, so FirstSemiFinal() is called even when NumSemiFinals is 0;
        ' the check only shows a message and loading carries on.
        If Comp.NumSemiFinals <> 0 And Comp.FirstSemiFinal() = 99 Then
            MsgBox("Internal Error: FirstSemiFinal = 99 when NumSemiFinals = 1")
        End If


        ' But first check if there is something to load (window may have created without form actually loaded!)
        If Not LoadInProgres Then
            ' Returning here also skips the reset of LoadInProgres and FirstTimeLoad at the end of
            ' the handler, so both flags keep their current values.
            Exit Sub
        End If

        Dim TestResult As DialogResult
        Dim CloseForm As Boolean

        CloseForm = False
        ' Only an OK from the confirmation keeps the form open; on later loads, or when there are
        ' no finals, no question is asked and CloseForm stays False.
        If FirstTimeLoad And Comp.NumFinals > 0 Then
            ProcessUserInputConfirmSemiAndFinals(TestResult)
            If TestResult <> DialogResult.OK Then
                CloseForm = True
            End If
        End If

        If Not CloseForm Then  ' This test needed in case the ProcessUserInputConfirmSemiAndFinals() was QUIT by user
            '------------------------------------------------------------------------------------------------------------

            If Comp.NumFinals > 0 Then
                ReCreateFinalLetters(Comp.FirstFinal) 'to change sessions heat heading/1
            End If

            If FirstTimeLoad Then
                ' Runs only on the first load and before the session button panel and OSS panel
                ' below are created.
                ConfigureOssArrays2()
            End If

            CreateSessionButtonPanel()
            RePositionSessionButtonPanel()

            CreateOSSPanel()

            ' The competition file is written after the panels are built and before any heat is
            ' loaded.
            WriteCompFile(sp_CompFileName)

            ' Find which heat/session is Active or NotOpenedYet
            '-----------------------------------------------------
            Dim I, J As Integer
            Dim SuccessThisFuncCall As Boolean

            SuccessThisFuncCall = False
            ' First pass: every heat of every session up to LastFinal is checked for Active
            ' status, and there is no Exit For, so if more than one heat is Active each one is
            ' loaded in turn and the last one stays on screen. For example, Active heat 2 of
            ' session 3 gives EnablePrintButtons(2, 2, False) and then LoadHeat(3, 2); a heat in
            ' session 1 uses (0, 0, True) instead.
            For I = 1 To Comp.LastFinal
                For J = 1 To Comp.OssNumHeats(I)
                    If Comp.OssHS(I, J) = HeatStatus.Active Then
                        If I = 1 Then
                            EnablePrintButtons(0, 0, True)
                        Else
                            EnablePrintButtons(I - 1, J, False)
                        End If
                        LoadHeat(I, J)
                        SuccessThisFuncCall = True
                    End If
                Next J
            Next I

            If Not SuccessThisFuncCall Then
                ' Second pass, used only when no heat is Active: tie-break 1 is checked before
                ' tie-break 2. Tie-break 1 enables printing up to the last heat of the last
                ' regular session, and tie-break 2 up to the last heat of session NumSessions +
                ' NumSemiFinals (with 3 sessions and 1 semi-final, that is session 4).
                If TB_Exists(1) AndAlso TB_Status(1) = TBStatus.Active Then
                    LoadTieBreak(1)
                    EnablePrintButtons(Comp.NumSessions, Comp.OssNumHeats(Comp.NumSessions), False)
                    SuccessThisFuncCall = True
                ElseIf TB_Exists(2) AndAlso TB_Status(2) = TBStatus.Active Then
                    LoadTieBreak(2)
                    EnablePrintButtons(Comp.NumSessions + Comp.NumSemiFinals, Comp.OssNumHeats(Comp.NumSessions + Comp.NumSemiFinals), False)
                    SuccessThisFuncCall = True
                End If
            End If


            If Not SuccessThisFuncCall Then

                ' Third pass: the first heat still NotOpenedYet is found in session order, and the
                ' heat just before it is loaded. If heat 1 of session 2 is the first unopened heat
                ' and session 1 has 4 heats, LoadHeat(1, 4) runs; if the very first heat is
                ' unopened, heat 1 of session 1 is loaded.
                For I = 1 To Comp.LastFinal
                    For J = 1 To Comp.OssNumHeats(I)
                        If Comp.OssHS(I, J) = HeatStatus.NotOpenedYet Then
                            If J > 1 Then
                                LoadHeat(I, J - 1)
                                EnablePrintButtons(I, J - 1, False)
                            ElseIf I > 1 Then
                                LoadHeat(I - 1, Comp.OssNumHeats(I - 1))
                                EnablePrintButtons(I - 1, Comp.OssNumHeats(I - 1), False)
                            Else
                                LoadHeat(1, 1)
                                EnablePrintButtons(1, 1, False)
                            End If
                            SuccessThisFuncCall = True
                            If SuccessThisFuncCall Then Exit For
                        End If
                    Next J
                    ' Leaves the outer loop as well, so only the first unopened heat is used.
                    If SuccessThisFuncCall Then Exit For
                Next I
            End If

            If Not SuccessThisFuncCall Then
                ' This can only happen if this comp has NumSemiFinals = 0 and NumFinals > 0
                If Comp.NumFinals > 0 Then
                    LoadHeat(I - 1, 1)
                    EnablePrintButtons(I - 1, 1, False)
                Else
                    LoadHeat(I - 1, J - 1)
                    EnablePrintButtons(I - 1, J - 1, False)
                End If
            End If
            '-----------------------------------------------------

            DisplayOssRaceNames = True
            ' Invalidating pnl_FormDataInfo makes it repaint now that DisplayOssRaceNames is set.
            pnl_FormDataInfo.Invalidate()

            If tpAutoTest Then
                btn_PrintAllResultsExcel.Enabled = True
            End If

            If FirstTimeLoad Then ConfigureOssSwitches(False, False)       'CreateOSSPanel() is called by LoadHeat() first time

        Else
            ' This is the path taken when the confirmation was not OK: other open forms are
            ' released and this form closes without loading a heat.
            ReleaseOpenForms2(Me.Name, 1, False, False, False, True, True, True)
            Me.Close()
        End If

        ' The session button panel is positioned again here because loading a heat above may have
        ' changed the layout.
        If Not CloseForm Then
            RePositionSessionButtonPanel()
            pnl_FormDataButtons.Refresh()
            UploadLiveStream1()
        End If

        ' Both flags are cleared on the close path as well as the load path, so any later Shown
        ' event returns early at the LoadInProgres check.
        LoadInProgres = False
        FirstTimeLoad = False

        ' InStr looks for tpAutoTestNumber inside "871", so any part of that text matches: "87"
        ' and "7" turn the format on, but "17" does not.
        If tpAutoTest Then
            'New but must be last so far.
            If InStr("871", tpAutoTestNumber) > 0 Then UseNewVersion3PrintFormat = True
        End If

        If tpAutoTest Then
            ' In auto-test mode these fixed labels replace the Comp.SessionDesc texts set in
            ' DefinePrintBoxes.
            lbl_PrintSession1.Text = "xSession 1"
            lbl_PrintSession2.Text = "xSession 2"
            lbl_PrintSession3.Text = "xSession 3"
            lbl_PrintSession4.Text = "xSession 4"
            lbl_PrintSemiFinal.Text = "xSemiFinal"
            lbl_PrintFinals1.Text = "xFinal"
            lbl_PrintFinalsAll.Text = "xBoth Finals"
        End If

        ' Set directly instead of from a language string, so this caption is the same in every
        ' language.
        btn_PrintIndividualEndResults.Text = ("Print Individual End Results")
    End Sub

    Private Sub frm_OSS_Activated(sender As Object, e As System.EventArgs)
        ' Form number 5 is marked as the active form before the main menu items are updated, and
        ' the menu update runs on every activation.
        sp_ActiveFormNum = 5
        F0.UpdateMainMenuItems9()
        If tpAutoTest Then
            spDumpWhenBroughtToFront = False
        End If

        'Not sure if this is actually needed. Perhaps the timer disables this. It what happens when form is 
        'MaxMinNormal before it is activated. It could be a program flow issue where the form is Loaded twice.
        spSuppressRebuildOfPanels = False
    End Sub

    Private Sub InitLocalVarFromPrevForms()
        ' Sessions are numbered in the order regular sessions, then semi-finals, then finals, so 3
        ' sessions, 1 semi-final and 2 finals give a total of 6. DefinePrintBoxes and
        ' ApplyLanguage use this same numbering.
        TotNumSessions = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
    End Sub

    ''' <summary>
    ''' Language strings set the captions, except that in auto-test mode several buttons get short
    ''' fixed codes in their place.
    ''' </summary>
    Private Sub ApplyLanguage()
        'tpAssignLanguageData-form04
        btn_Save.Text = txtComT001
        btn_Close.Text = txtComT002

        gbox_SFPopMethod.Text = txtF05T120
        rbtn_SFSeeding.Text = txtF05T121
        rbtn_SFDraw.Text = txtF05T122

        gbox_PrintPreRes.Text = txtF05T130
        If Not tpAutoTest Then
            btn_PrintSession1.Text = txtComT012
            btn_PrintSession2.Text = txtComT012
            btn_PrintSession3.Text = txtComT012
            btn_PrintSession4.Text = txtComT012
            btn_PrintSemiFinal.Text = txtComT012
            btn_PrintFinals1.Text = txtComT012
            btn_PrintFinalsAll.Text = txtComT012
        Else
            btn_PrintSession1.Text = ("PR_S1")
            btn_PrintSession2.Text = ("PR_S2")
            btn_PrintSession3.Text = ("PR_S3")
            btn_PrintSession4.Text = ("PR_S4")
            ' + binds tighter than &, so the number is added before it is joined to the text: with
            ' 3 sessions this reads "PR_S4", and with 1 semi-final and 2 finals the next two lines
            ' give "PR_S5" and "PR_S6".
            btn_PrintSemiFinal.Text = ("PR_S" & Comp.NumSessions + 1)
            btn_PrintFinals1.Text = ("PR_S" & Comp.NumSessions + Comp.NumSemiFinals + 1)
            btn_PrintFinalsAll.Text = ("PR_S" & Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals)
        End If
        btn_Upload.Text = txtF05T131

        gbox_PrintPSS.Text = txtF05T140
        If Not tpAutoTest Then
            btn_PrintPSSAll.Text = txtF05T141
            btn_PrintPSSSemiFinalsOnly.Text = txtF05T142
            btn_PrintPSSFinalsOnly.Text = txtF05T143
            btn_PrintAddInfoSessions.Text = txtF05T161
            btn_PrintAddInfoSemiFinals.Text = txtF05T162
            btn_PrintAddInfoFinals.Text = txtF05T163
        Else
            btn_PrintPSSAll.Text = ("SS_All")
            btn_PrintPSSSemiFinalsOnly.Text = ("SS_SF")
            btn_PrintPSSFinalsOnly.Text = ("SS_Fin")
            btn_PrintAddInfoSessions.Text = ("HI_All")
            btn_PrintAddInfoSemiFinals.Text = ("HI_SF")
            btn_PrintAddInfoFinals.Text = ("HI_Fin")
        End If

        gbox_PrintAllResults.Text = txtF05T150
        btn_PrintAllResultsPDF.Text = txtF05T151
        btn_PrintAllResultsExcel.Text = txtF05T152

        gbox_PrintAddHeatInfo.Text = txtF05T160
        If Not tpAutoTest Then
            btn_CloseHeat.Text = txtF05T200
        Else
            btn_CloseHeat.Text = ("Close_Heat")
        End If
        btn_DeleteAll.Text = txtF05T201
        btn_TestUpload.Text = txtF05T202
        If Not tpAutoTest Then
            btn_SortHeat.Text = txtF05T203
            chbox_CountBack.Text = txtF05T252
        Else
            btn_SortHeat.Text = ("Sort_Heat")
            chbox_CountBack.Text = ("Count_Back")
        End If
        btn_WriterHelp.Text = txtF05T205
        btn_ConfHatColor.Text = txtF05T206
        chbox_UsePP.Text = txtF05T250
        chbox_OSSTestMode.Text = txtF05T251
        chbox_AutoSave.Text = txtF05T253
        chbox_AutoUploadCurHeat.Text = txtF05T254
        chbox_AlwaysCF.Text = txtF05T255
        chbox_PosMode.Text = txtF05T256

        ttip_CtrlButton.IsBalloon = True
        ' 20000 ms keeps the balloon tooltip open for 20 seconds.
        ttip_CtrlButton.AutoPopDelay = 20000
        ttip_CtrlButton.ToolTipTitle = "This page is Dynamic"
    End Sub

    Private Sub DefinePrintBoxes()
        ' BtnsPerRow counts how many columns have been filled in the current box, and each new
        ' button goes to x = 10 + BtnsPerRow * 100 (BW 90 plus SpaceX 10). Labels sit at y 30 and
        ' buttons at y 60.
        Dim BtnsPerRow As Integer
        Dim StartX, StartY, BW, BH, SpaceX, SpaceY As Integer
        Dim GroupSpaceX, BtnY, BoxBtnY As Integer

        BtnsPerRow = 0
        BW = 90
        BH = 28
        SpaceX = 10

        StartX = 0
        StartY = 12

        GroupSpaceX = 20
        SpaceY = 10

        BtnY = 60
        BoxBtnY = 30

        ' Define Size of BUTTONS
        btn_PrintSession1.Size = New Size(BW, BH)
        btn_PrintSession2.Size = New Size(BW, BH)
        btn_PrintSession3.Size = New Size(BW, BH)
        btn_PrintSession4.Size = New Size(BW, BH)
        btn_PrintSemiFinal.Size = New Size(BW, BH)
        btn_PrintFinals1.Size = New Size(BW, BH)
        btn_PrintFinalsAll.Size = New Size(BW, BH)

        ' Session columns are created only for sessions 1 up to LastSession. Each label and button
        ' is shown but disabled until something enables it.
        If Comp.LastSession >= 1 Then
            lbl_PrintSession1.Visible = True
            btn_PrintSession1.Visible = True
            lbl_PrintSession1.Enabled = False
            btn_PrintSession1.Enabled = False
            btn_Upload.Enabled = False
            lbl_PrintSession1.Text = Comp.SessionDesc(1, False, False)

            lbl_PrintSession1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintSession1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        If Comp.LastSession >= 2 Then
            lbl_PrintSession2.Visible = True
            btn_PrintSession2.Visible = True
            lbl_PrintSession2.Enabled = False
            btn_PrintSession2.Enabled = False

            lbl_PrintSession2.Text = Comp.SessionDesc(2, False, False)

            lbl_PrintSession2.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintSession2.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        If Comp.LastSession >= 3 Then
            lbl_PrintSession3.Visible = True
            btn_PrintSession3.Visible = True
            lbl_PrintSession3.Enabled = False
            btn_PrintSession3.Enabled = False

            lbl_PrintSession3.Text = Comp.SessionDesc(3, False, False)

            lbl_PrintSession3.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintSession3.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        ' Only four session buttons exist, so a fourth session column is added only when
        ' LastSession is exactly 4.
        If Comp.LastSession = 4 Then
            lbl_PrintSession4.Visible = True
            btn_PrintSession4.Visible = True
            lbl_PrintSession4.Enabled = False
            btn_PrintSession4.Enabled = False

            lbl_PrintSession4.Text = Comp.SessionDesc(4, False, False)

            lbl_PrintSession4.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintSession4.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        If Comp.NumSemiFinals = 1 Then
            lbl_PrintSemiFinal.Visible = True
            btn_PrintSemiFinal.Visible = True
            lbl_PrintSemiFinal.Enabled = False
            btn_PrintSemiFinal.Enabled = False

            ' The semi-final column takes its description from session number NumSessions + 1.
            lbl_PrintSemiFinal.Text = Comp.SessionDesc(Comp.NumSessions + 1, False, False)

            lbl_PrintSemiFinal.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintSemiFinal.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        If Comp.NumFinals = 1 Then
            lbl_PrintFinals1.Visible = True
            btn_PrintFinals1.Visible = True
            lbl_PrintFinals1.Enabled = False
            btn_PrintFinals1.Enabled = False

            lbl_PrintFinals1.Text = Comp.SessionDesc(Comp.NumSessions + Comp.NumSemiFinals + 1, False, False)

            lbl_PrintFinals1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintFinals1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        ' With two finals, two columns are filled: Finals1 for the first final, and FinalsAll
        ' described by the last session number, NumSessions + NumSemiFinals + NumFinals.
        If Comp.NumFinals = 2 Then
            btn_PrintFinals1.Visible = True
            lbl_PrintFinals1.Visible = True
            btn_PrintFinals1.Enabled = False
            lbl_PrintFinals1.Enabled = False

            lbl_PrintFinals1.Text = Comp.SessionDesc(Comp.NumSessions + Comp.NumSemiFinals + 1, False, False)

            btn_PrintFinalsAll.Visible = True
            lbl_PrintFinalsAll.Visible = True
            btn_PrintFinalsAll.Enabled = False
            lbl_PrintFinalsAll.Enabled = False

            lbl_PrintFinalsAll.Text = Comp.SessionDesc(Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals, False, False)

            lbl_PrintFinals1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintFinals1.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1

            lbl_PrintFinalsAll.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 30)
            btn_PrintFinalsAll.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), 60)

            BtnsPerRow += 1
        End If

        btn_Upload.Visible = True
        btn_Upload.Location = New Point(10, 100)
        ' The upload button spans all the columns above it, minus the gap after the last one. For
        ' example, with 6 columns the width is 6 * 100 - 10 = 590, which reaches from x 10 to x
        ' 600.
        btn_Upload.Size = New Size(BtnsPerRow * (BW + SpaceX) - SpaceX, BH)

        ' Resize gbox_PrintPreRes so BtnsPerRow buttons fit inside of gbox_PrintPreRes
        '-----------------------------------------------------------------------    
        Dim X, Y, W1, W2 As Integer

        X = StartX
        Y = StartY
        gbox_PrintPreRes.Location = New Point(X, Y)

        ' The box is made wide enough for every column, and it is never narrower than the width
        ' FindGroupboxWidth returns. The same rule is used for the other three boxes.
        W1 = 10 + BtnsPerRow * (BW + SpaceX)
        W2 = FindGroupboxWidth(gbox_PrintPreRes)
        If W1 > W2 Then
            gbox_PrintPreRes.Width = W1
        Else
            gbox_PrintPreRes.Width = W2
        End If

        ' Placed 10 pixels to the right of gbox_PrintPreRes, and lowered by the y of the session 1
        ' button, so it lines up with the row of print buttons.
        btn_PrintIndividualEndResults.Location = New Point(gbox_PrintPreRes.Location.X + gbox_PrintPreRes.Width + 10, gbox_PrintPreRes.Location.Y + btn_PrintSession1.Location.Y)

        ' -----------------
        ' *** Print PSS *** 
        ' ----------------- 
        ' Resize gbox_PrintPSS so BtnsPerRow buttons fit inside of gbox_PrintPSS
        '-----------------------------------------------------------------------    
        X = gbox_PrintPreRes.Location.X + gbox_PrintPreRes.Width + GroupSpaceX
        Y = gbox_PrintPreRes.Location.Y

        BtnsPerRow = 0

        ' Define Size of BUTTONS
        btn_PrintPSSAll.Size = New Size(BW, BH)
        btn_PrintPSSSemiFinalsOnly.Size = New Size(BW, BH)
        btn_PrintPSSFinalsOnly.Size = New Size(BW, BH)

        ' The "all" button is always shown, while the semi-final and finals buttons are shown only
        ' when the competition has them. All buttons in this box sit at y 30.
        btn_PrintPSSAll.Visible = True
        btn_PrintPSSAll.Enabled = False
        btn_PrintPSSAll.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
        BtnsPerRow += 1

        If Comp.NumSemiFinals = 1 Then
            btn_PrintPSSSemiFinalsOnly.Visible = True
            btn_PrintPSSSemiFinalsOnly.Enabled = False
            btn_PrintPSSSemiFinalsOnly.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
            BtnsPerRow += 1
        Else
            btn_PrintPSSSemiFinalsOnly.Visible = False
        End If

        If Comp.NumFinals > 0 Then
            btn_PrintPSSFinalsOnly.Visible = True
            btn_PrintPSSFinalsOnly.Enabled = False
            btn_PrintPSSFinalsOnly.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
            BtnsPerRow += 1
        Else
            btn_PrintPSSFinalsOnly.Visible = False
        End If

        ' Resize gbox_PrintPSS so BtnsPerRow buttons fit inside of gbox_PrintPreRes
        '-----------------------------------------------------------------------    
        X = StartX
        ' Second row: starts at the left edge, 10 pixels below gbox_PrintPreRes.
        Y = StartY + gbox_PrintPreRes.Height + SpaceY
        gbox_PrintPSS.Location = New Point(X, Y)

        W1 = 10 + BtnsPerRow * (BW + SpaceX)
        W2 = FindGroupboxWidth(gbox_PrintPSS)
        If W1 > W2 Then
            gbox_PrintPSS.Width = W1
        Else
            gbox_PrintPSS.Width = W2
        End If

        ' ---------------------------
        ' *** Print All OSS Results *** 
        ' --------------------------- 

        ' Resize gbox_PrintResults so TotBtnsPerRow buttons fit inside of gbox_PrintResults
        '----------------------------------------------------------------------------------    
        BtnsPerRow = 0

        ' Define Size of BUTTONS
        btn_PrintAllResultsPDF.Size = New Size(BW, BH)
        btn_PrintAllResultsExcel.Size = New Size(BW, BH)

        btn_PrintAllResultsPDF.Visible = True
        btn_PrintAllResultsPDF.Enabled = False
        btn_PrintAllResultsPDF.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
        BtnsPerRow += 1

        btn_PrintAllResultsExcel.Visible = True
        btn_PrintAllResultsExcel.Enabled = False
        btn_PrintAllResultsExcel.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
        BtnsPerRow += 1

        ' Resize gbox_PrintResults so TotBtnsPerRow buttons fit inside of gbox_PrintResults
        '----------------------------------------------------------------------------------    
        X = StartX + gbox_PrintPSS.Width + GroupSpaceX
        Y = StartY + gbox_PrintPreRes.Height + SpaceY
        gbox_PrintAllResults.Location = New Point(X, Y)

        W1 = 10 + BtnsPerRow * (BW + SpaceX)
        W2 = FindGroupboxWidth(gbox_PrintAllResults)
        If W1 > W2 Then
            gbox_PrintAllResults.Width = W1
        Else
            gbox_PrintAllResults.Width = W2
        End If

        X = StartX + gbox_PrintPSS.Width + GroupSpaceX + gbox_PrintAllResults.Width + GroupSpaceX
        Y = StartY + gbox_PrintPreRes.Height + SpaceY
        pnl_ChBoxes.Location = New Point(X, Y)

        ' -----------------------------
        ' *** Print Add Heat Info *** 
        ' ----------------------------
        ' Resize gbox_PrintResults so TotBtnsPerRow buttons fit inside of gbox_PrintResults
        '----------------------------------------------------------------------------------    

        BtnsPerRow = 0

        ' Define Size of BUTTONS
        btn_PrintAddInfoSessions.Size = New Size(BW, BH)
        btn_PrintAddInfoSemiFinals.Size = New Size(BW, BH)
        btn_PrintAddInfoFinals.Size = New Size(BW, BH)

        btn_PrintAddInfoSessions.Visible = True
        btn_PrintAddInfoSessions.Enabled = False
        btn_PrintAddInfoSessions.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
        BtnsPerRow += 1

        If Comp.NumSemiFinals = 1 Then
            btn_PrintAddInfoSemiFinals.Visible = True
            btn_PrintAddInfoSemiFinals.Enabled = False
            btn_PrintAddInfoSemiFinals.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
            BtnsPerRow += 1
        Else
            btn_PrintAddInfoSemiFinals.Visible = False
        End If

        If Comp.NumFinals > 0 Then
            btn_PrintAddInfoFinals.Visible = True
            btn_PrintAddInfoFinals.Enabled = False
            btn_PrintAddInfoFinals.Location = New Point(10 + BtnsPerRow * (BW + SpaceX), BoxBtnY)
            BtnsPerRow += 1
        Else
            btn_PrintAddInfoFinals.Visible = False
        End If

        ' Resize gbox_PrintResults so BtnsPerRow buttons fit inside of gbox_PrintResults
        '-------------------------------------------------------------------------------    
        X = StartX
        ' Third row: sits below both earlier rows, with 10 pixels between each row.
        Y = StartY + gbox_PrintPreRes.Height + SpaceY + gbox_PrintPSS.Height + SpaceY
        gbox_PrintAddHeatInfo.Location = New Point(X, Y)

        W1 = 10 + BtnsPerRow * (BW + SpaceX)
        W2 = FindGroupboxWidth(gbox_PrintAddHeatInfo)
        If W1 > W2 Then
            gbox_PrintAddHeatInfo.Width = W1
        Else
            gbox_PrintAddHeatInfo.Width = W2
        End If

        ' pnl_Buttons sits on the third row, 20 pixels to the right of gbox_PrintAddHeatInfo.
        X = StartX + gbox_PrintAddHeatInfo.Width + GroupSpaceX
        Y = StartY + gbox_PrintPreRes.Height + SpaceY + gbox_PrintPSS.Height + SpaceY
        pnl_Buttons.Location = New Point(X, Y)

        ' Now size Buttons that are in PrintResults-Box
        Dim R, WCT As Integer

        R = 15

        ' Sets btn_OpenHeat to each of its four captions in turn to find the widest one, and also
        ' compares the sort button's caption. When this finishes, btn_OpenHeat shows "Close this
        ' Final".
        btn_OpenHeat.Text = "Open this Semi-Final"
        WCT = ControlTextWidth(btn_OpenHeat)
        btn_OpenHeat.Text = "Close this Semi-Final"
        If WCT < ControlTextWidth(btn_OpenHeat) Then WCT = ControlTextWidth(btn_OpenHeat)
        btn_OpenHeat.Text = "Open this Final"
        If WCT < ControlTextWidth(btn_OpenHeat) Then WCT = ControlTextWidth(btn_OpenHeat)
        btn_OpenHeat.Text = "Close this Final"
        If WCT < ControlTextWidth(btn_OpenHeat) Then WCT = ControlTextWidth(btn_OpenHeat)
        If WCT < ControlTextWidth(btn_SortHeat) Then WCT = ControlTextWidth(btn_SortHeat)

        ' The open, close and sort buttons share one width (widest caption + 15), so switching
        ' captions never needs a resize.
        btn_OpenHeat.Width = WCT + R
        btn_CloseHeat.Width = WCT + R
        btn_SortHeat.Width = WCT + R
        btn_TestUpload.Width = ControlTextWidth(btn_TestUpload) + R
        btn_ConfHatColor.Width = ControlTextWidth(btn_ConfHatColor) + R

        ' btn_OpenHeat and btn_CloseHeat are placed at the same point in pnl_Buttons.
        btn_OpenHeat.Location = New Point(10, 10)

        btn_CloseHeat.Location = New Point(10, 10)
        btn_SortHeat.Location = New Point(btn_CloseHeat.Location.X + btn_CloseHeat.Width + 10, 10)

        btn_TestUpload.Location = New Point(btn_SortHeat.Location.X + btn_SortHeat.Width + 10, 10)

        ' Placed directly below the test upload button, 10 pixels lower, in the same column.
        btn_ConfHatColor.Location = New Point(btn_TestUpload.Location.X, btn_TestUpload.Location.Y + btn_TestUpload.Height + 10)

        ' The panel ends 10 pixels past the test upload button, which is the right-most button in
        ' the first row.
        pnl_Buttons.Width = btn_TestUpload.Location.X + btn_TestUpload.Width + 10

        ' pnl_FormCtrl2 fills pnl_FormCtrl from its own left edge to 10 pixels short of the right
        ' edge.
        pnl_FormCtrl2.Width = pnl_FormCtrl.Width - pnl_FormCtrl2.Location.X - 10
    End Sub

    ''' <summary>
    ''' Only btn_Ctrl and the confirm semi-and-finals button are turned on here; the print boxes,
    ''' heat buttons and the listed check boxes are all turned off.
    ''' </summary>
    Private Sub ReSetCtrlButtons()
        btn_Ctrl.Enabled = True

        '  Enable "ONLY SOME BUTTONS FOR UNSAVED COMP
        btn_ConfirmSemiAndFinals.Enabled = True

        ' Disable all buttons for SAVED COMP
        '-----------------------------------
        gbox_PrintPreRes.Enabled = False
        ' Each button is also disabled on its own. As a result, enabling the group box again later
        ' does not make its buttons usable until each one is enabled separately.
        btn_PrintSession1.Enabled = False
        btn_PrintSession2.Enabled = False
        btn_PrintSession3.Enabled = False
        btn_PrintSession4.Enabled = False
        btn_PrintSemiFinal.Enabled = False
        btn_PrintFinals1.Enabled = False
        btn_PrintFinalsAll.Enabled = False
        btn_Upload.Enabled = False

        gbox_PrintPSS.Enabled = False
        btn_PrintPSSAll.Enabled = False
        btn_PrintPSSSemiFinalsOnly.Enabled = False
        btn_PrintPSSFinalsOnly.Enabled = False

        gbox_PrintAddHeatInfo.Enabled = False
        btn_PrintAddInfoSessions.Enabled = False
        btn_PrintAddInfoSemiFinals.Enabled = False
        btn_PrintAddInfoFinals.Enabled = False

        gbox_PrintAllResults.Enabled = False
        btn_PrintAllResultsPDF.Enabled = False
        btn_PrintAllResultsExcel.Enabled = False

        btn_CloseHeat.Enabled = False
        btn_SortHeat.Enabled = False
        btn_DeleteAll.Enabled = False
        btn_TestUpload.Enabled = False
        btn_WriterHelp.Enabled = False
        btn_ChangeOSS.Enabled = False
        btn_ConfHatColor.Enabled = False

        chbox_TotalsOnly.Enabled = False

        '          ChBoxeS
        '--------------------------
        chbox_PosMode.Enabled = False
        chbox_CountBack.Enabled = False
        chbox_AutoUploadCurHeat.Enabled = False
        chbox_AssistLiveStream.Enabled = False
        chbox_OSSTestMode.Enabled = False
        chbox_UsePP.Enabled = False

        btn_PrintIndividualEndResults.Enabled = False
    End Sub

End Class
