' Handles the score sheet header checkboxes and prepares the data for the Score Sheet Corrections
' dialog. Each checkbox pairs a MouseDown handler that sets a flag with a CheckedChanged handler
' that runs only while that flag is set. The handler clears the flag first, so when the code
' itself sets Checked, the event it raises is ignored. Changes are written with M3.WriteCompFile,
' and the heat or tie break is reloaded. For corrections, ChOssFormsPreProcess copies the Comp
' state into ChOss, frm_ChOss0 is shown modally, and ChOssFormsPostProcess runs only for an OK,
' Yes or Retry result.
Option Explicit On

Imports System.IO
Imports GemBox.Spreadsheet
Imports ZalvaRel.M3b
Imports ZalvaRel.M5

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form


    '----------------
    ' Module Globals
    '----------------


    '-------------------------
    ' Score Sheet HEADER EVENTS
    '-------------------------

    Private Sub chbox_OSSTestMode_MouseDown(sender As Object, e As System.EventArgs) Handles chbox_OSSTestMode.MouseDown
        ' Marks the next CheckedChanged as caused by the user rather than by code.
        chbox_OSSTestMode_ExecuteCode = True
    End Sub
    Private Sub chbox_OSSTestMode_CheckedChanged(sender As Object, e As System.EventArgs) Handles chbox_OSSTestMode.CheckedChanged
        If chbox_OSSTestMode_ExecuteCode = False Then Exit Sub
        chbox_OSSTestMode_ExecuteCode = False
        ' Undoes the toggle the click just made. The flag was cleared first, so the CheckedChanged
        ' raised by this assignment returns at once and the final state is left to
        ' ConfigureOssSwitches.
        chbox_OSSTestMode.Checked = Not (chbox_OSSTestMode.Checked)
        ConfigureOssSwitches(False, False)
    End Sub
    ''' <summary>
    ''' Does nothing unless the caller has set chbox_OSSTestMode_ExecuteCode to True beforehand. The
    ''' flag is cleared here, so setting Checked below does not run the click handler's logic.
    ''' </summary>
    Private Sub chbox_OSSTestMode_Set(chboxNewState As Boolean, chboxInitialize As Boolean, Optional firstTime As Boolean = False)
        If chbox_OSSTestMode_ExecuteCode = False Then Exit Sub
        chbox_OSSTestMode_ExecuteCode = False

        Dim checkedChanged As Boolean = False
        If chbox_OSSTestMode.Checked <> chboxNewState Then
            chbox_OSSTestMode.Checked = chboxNewState
            checkedChanged = True
        End If
        If chboxNewState Then
            chbox_OSSTestMode.Font = New Font(chbox_OSSTestMode.Font.FontFamily, chbox_OSSTestMode.Font.Size, FontStyle.Bold Or FontStyle.Italic)
            chbox_OSSTestMode.ForeColor = Color.Red
        Else
            chbox_OSSTestMode.Font = New Font(chbox_OSSTestMode.Font.FontFamily, chbox_OSSTestMode.Font.Size, FontStyle.Regular)
            chbox_OSSTestMode.ForeColor = Color.Gray
        End If
        '   write comp file at initial Load (firstTime), or when a user changes it
        If ((chboxInitialize And firstTime) Or (Not chboxInitialize And checkedChanged)) Then
            Comp.OSSTestMode = chbox_OSSTestMode.Checked
            M3.WriteCompFile(sp_CompFileName)
        End If
        ' reload Score Sheet form if there was a change
        If Not chboxInitialize And checkedChanged Then
            ' A session number of zero or less means the tie break is on screen rather than a
            ' heat.
            If CurrentlyDisplayedSession > 0 Then
                ' reload Heat if a Heat is displayed
                LoadHeat(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
            Else
                'reload TieBreak if the TieBreak is displayed
                LoadTieBreak(CurrentlyDisplayedHeat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same user-click flag pattern as the test mode checkbox: set on MouseDown and consumed by
    ''' CheckedChanged.
    ''' </summary>
    Private chbox_UsePP_ExecuteCode As Boolean
    Private Sub chbox_UsePP_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chbox_UsePP.MouseDown
        chbox_UsePP_ExecuteCode = True
    End Sub
    Private Sub chbox_UsePP_CheckedChanged(sender As Object, e As System.EventArgs) Handles chbox_UsePP.CheckedChanged
        If chbox_UsePP_ExecuteCode = False Then Exit Sub
        chbox_UsePP_ExecuteCode = False

        ' The settings are keyed by the session and heat currently on screen, so they apply only
        ' to that heat.
        Dim sx As Integer = CurrentlyDisplayedSession
        Dim hx As Integer = CurrentlyDisplayedHeat
        Dim i As Integer
        Dim PenlatyPoints_DataExists As Boolean = False

        If chbox_UsePP.Checked Then
            'show PP column
            Comp.OssUsePP(sx, hx) = True
            If tp_OSSTestMode = False Then
                ' there is no need for an instruction if testing mode active
                MessageBox.Show(Text:="Penalty Points column for the active Heat will now be displayed," & vbCrLf & vbCrLf &
                                "Select 'Score Sheet Corrections' menu item if you want to delete" & vbCrLf &
                                "the 'Non Performance' row in the Penalty Points column for the current Heat",
                                caption:="Penalty Points activated",
                                buttons:=MessageBoxButtons.OK,
                                icon:=MessageBoxIcon.Information)
            End If
        Else
            'hide PP column

            ' clear zero values in PP column
            For i = 1 To Comp.OssNumLines(sx, hx)
                ' A "0" is treated as no entry. If every row holds "0" or "", the check below
                ' finds no data and the column can be hidden. These blanks stay in Comp even when
                ' the column is kept.
                If Comp.OssPP(sx, hx, i) = "0" Then
                    Comp.OssPP(sx, hx, i) = ""
                End If
            Next i

            ' check if data exists in PP column
            For i = 1 To Comp.OssNumLines(sx, hx)
                If Comp.OssPP(sx, hx, i) <> "" Then
                    PenlatyPoints_DataExists = True
                End If
            Next i

            If PenlatyPoints_DataExists Then
                ' data in PP column exists --> leave this check box checked
                MessageBox.Show(
                Text:="You can't remove the Penalty Points column when Penalty Points" & vbCrLf &
                      "have been entered in the Penalty Points column." & vbCrLf & vbCrLf &
                      "Correct or delete Penalty Points before canceling the Penalty Points column" & vbCrLf &
                      "or delete the 'Non Performance' rows in the Penalty Points column." & vbCrLf & vbCrLf &
                      "Select 'Score Sheet Corrections' menu item if you want to" & vbCrLf &
                      "delete the 'Non Performance' row in the Penalty Points column" & vbCrLf &
                      "for the current Heat.",
                caption:="Penalty Points error",
                buttons:=MessageBoxButtons.OK,
                icon:=MessageBoxIcon.Information)
                ' Re-checking raises CheckedChanged again, but the flag is already False, so that
                ' call returns at once. Exit Sub also skips the reload, the comp file write and
                ' the input registration below.
                chbox_UsePP.Checked = True
                Exit Sub
            Else
                ' no data in PP column exists --> remove PP column and hide checkbox as expected
                Comp.OssUsePP(sx, hx) = False

                'update current heat in spreadsheet file
                AutoUploadCurrentHeat(sx, hx)

                If tp_OSSTestMode = False Then
                    ' there is no need for an instruction if testing mode active
                    MessageBox.Show(Text:="Penalty Points column for the active Heat will now be hidden",
                                    caption:="Penalty Points diabled",
                                    buttons:=MessageBoxButtons.OK,
                                    icon:=MessageBoxIcon.Information)
                End If
            End If
        End If

        ' and update the form
        LoadHeat(sx, hx)

        ' and update the Comp file
        M3.WriteCompFile(sp_CompFileName)

        ' register user input
        RegistrateUserInput()
    End Sub

    Private Sub chbox_AutoSave_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chbox_AutoSave.MouseDown

    End Sub
    Private Sub chbox_AutoSave_CheckedChanged(sender As Object, e As System.EventArgs) Handles chbox_AutoSave.CheckedChanged

    End Sub

    Private Sub chbox_CFtoFinals_MouseDown(sender As Object, e As System.EventArgs) Handles chbox_AlwaysCF.MouseDown

    End Sub
    Private Sub chbox_CFtoFinals_CheckedChanged(sender As Object, e As System.EventArgs) Handles chbox_AlwaysCF.CheckedChanged

    End Sub

    ''' <summary>
    ''' The comp file is written first, and only then is form 5 flagged as saved.
    ''' </summary>
    Private Sub SaveDefaultMandentoryValues()
        M3.WriteCompFile(sp_CompFileName)
        Comp.FormIsSaved(5) = True
    End Sub

    Private Sub btn_ScoreSheetCorrections_Click(sender As Object, e As EventArgs) Handles btn_ScoreSheetCorrections.Click
        ' ChOss ==> change Oss SheetS
        ChOssFormsPreProcess()

        Dim DialogResultStatus As New DialogResult
        ' The result is captured before Dispose, so it is still available once the form is
        ' released.
        DialogResultStatus = frm_ChOss0.ShowDialog()
        frm_ChOss0.Dispose()

        ' updates after closing a ChOss form
        If DialogResultStatus <> DialogResult.Cancel Then
            ' Cancel is screened out above. No, Abort, Ignore and None also skip the
            ' post-processing, so ChOss data is never written back for those results.
            If DialogResultStatus = DialogResult.OK Or
               DialogResultStatus = DialogResult.Yes Or
               DialogResultStatus = DialogResult.Retry Then
                ' see also comments in Form ChOss0
                ChOssFormsPostProcess()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads ChOss with a full copy of the current competition state, which the correction forms
    ''' then work on. ReSeed is reset and the three update dictionaries are emptied on every call,
    ''' so nothing pending from an earlier corrections session carries over.
    ''' </summary>
    Private Sub ChOssFormsPreProcess()
#If DEBUG Then
        ' Debug builds only: the stopwatch and the counter t trace the elapsed milliseconds after
        ' each group of copies.
        Dim watch As System.Diagnostics.Stopwatch = System.Diagnostics.Stopwatch.StartNew()
#End If

        Dim t As Integer = 0

        ChOss.DrawMode = Comp.DrawMode
        ChOss.CFtoFinals = Comp.CFtoFinals
        ' Always starts False here, whatever it was left at by the last corrections session.
        ChOss.ReSeed = False
        ChOss.NumLowerFinals =  Comp.NumLowerFinals
#If DEBUG Then
        t += 1 ' step 1
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
        ChOss.SessionsStarted() = Comp.SessionsStarted()
        ChOss.SemiFinalsStarted() = Comp.SemiFinalsStarted()
        ChOss.FinalsStarted() = Comp.FinalsStarted()
#If DEBUG Then
        t += 1 ' step 2
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
        ' Empties the dictionaries that record pending updates per unit and per final, and the
        ' finals to recalculate.
        ChOss.ClearDict("SavedUpdatesInUnit")
        ChOss.ClearDict("SavedUpdatesInFinal")
        ChOss.ClearDict("RecalcFinal")
#If DEBUG Then
        t += 1 ' step 3
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
        ' Each Initiate call receives a whole array from Comp covering all units, heats and lines,
        ' not just the heat on screen.
        ChOss.InitiateUnitIDs(Comp.AllUnitIDs)
        ChOss.InitiateUnitNames(Comp.AllUnitNames)
        ChOss.InitiateNumHeats(Comp.AllOssNumHeats)
        ChOss.InitiateNumRaces(Comp.AllOsxNumRaces)
        ChOss.InitiateNumLines(Comp.AllOssNumLines)
        ChOss.InitiateDraw(Comp.AllOssDraw)
        ChOss.InitiateRRE(Comp.AllOssRRE)
        ChOss.InitiateRRS(Comp.AllOssRRS)

        ChOss.InitiatePP(Comp.AllOssPP)
#If DEBUG Then
        t += 1 ' step 4
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
        ChOss.InitiateTotal(Comp.AllOssTotal)
        ChOss.InitiateCF(Comp.AllOssCF)
        ChOss.InitiateGT(Comp.AllOssGT)
        ChOss.InitiatePos(Comp.AllOssPos)

        ' Tie-break data (TBeF, its positions and groups) is copied alongside the heat results.
        ChOss.InitiateTBeF(Comp.AllTBeF)
#If DEBUG Then
        t += 1 ' step 5
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
        ChOss.InitiateTBeFPos(Comp.AllTBeFPos)
        ChOss.InitiateTBeFGroup(Comp.AllTBeFGroup)

        ' The race mode is copied before the race data, and the HS and RS arrays are copied last.
        ChOss.InitiateAdvancedRacesMode(Comp.AllOsxAdvancedRacesMode)
        ChOss.InitiateRaces(Comp.AllOsxRaces)
        ChOss.InitiateHS(Comp.AllOssHS)
        ChOss.InitiateRS(Comp.AllOssRS)
#If DEBUG Then
        t += 1 ' step 6
        Trace.WriteLine(String.Format("ChOss-1 {0} {1}", t, watch.ElapsedMilliseconds))
#End If
    End Sub
End Class
