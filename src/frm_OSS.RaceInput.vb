Imports System.Drawing.Drawing2D
Imports GemBox.Spreadsheet

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    Dim CurrentlyDisplayedSession As Integer
    Dim CurrentlyDisplayedHeat As Integer
    Dim DisplayOssRaceNames As Boolean
    Dim ColorInputBoxOpen As System.Drawing.Color
    Dim ColorInputBoxClosed As System.Drawing.Color
    Dim RacePointsEntered As Boolean
    '
    Dim pnl_PaintS As Integer  'defined every time pnl_PaintS_Paint gets called
    Dim pnl_PaintH As Integer
    Dim pnl_PaintInc As Integer
    '
    '===========================================
    'Arrays start here
    '===========================================
    'This is a array for all teamnames for each panel in a session
    'The size of the aray will never change, that is it will always contain space for number of teams REGARDLESS of how many teams are competing
    'Each time a specified heat is seleted, the team name for the assoiated teams is copied into the array
    Dim tbox_TeamID1() As TextBox
    'This is a array containing all the Race Point Entrys for each team in the panel. The Containers in the first element [x,y] represents the
    'X coordinate, and contains going from top to bottom of the table containing all race point TextEntry boxes for one team IN ONE SPECIFIED RACE
    'The second element represents the y coordinate going from left to right. Its communicated to the user as THE teams numeric ID,
    'One array per heat, this array will be loaded/ruin new each time a heat is selected by the user
    Dim tbox_RRE(,) As TextBox
    'This is a array containing all the total race point eentrys
    Dim tbox_TRRE() As TextBox
    'A array containing all the cumulative race point entries
    Dim tbox_RRS(,) As TextBox
    'A array containing all the PP information for the pilots in the panel
    Dim tbox_PP() As TextBox
    'A array containing the total race points for each pilot in the panel
    Dim tbox_Totals() As TextBox
    'A array containing the total points for the pilot incl COMPARISON points
    Dim tbox_GT() As TextBox
    'A array containing the actual position the pilot have in panel at the moment
    Dim tbox_Pos() As TextBox
    Dim xbtn_ViewResults() As Button
    Dim btn_CloseRace() As Button
    'This is a array with the same coordinates as tbox_RRE
    Dim tbox_RRE_ExecuteCode(,) As Boolean
    ''' <summary>
    ''' These flags are indexed like tbox_TRRE and tbox_PP. A False entry makes the matching change
    ''' handler return at once.
    ''' </summary>
    Dim tbox_TRRE_ExecuteCode() As Boolean
    Dim tbox_PP_ExecuteCode() As Boolean
    '
    '===========================================
    'End of all Arrays
    '===========================================
    '
    '===========================================
    'Private variables start here
    '===========================================
    Private X4 As Integer
    Private RaceNamesX As Integer
    Private RaceNamesIndentX As Integer
    Private RaceNamesY As Integer
    Private RaceNamesIndentY As Integer
    '
    '===========================================
    'End of all Globals
    '===========================================


    Private Sub pnl_OSS_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnl_FormDataInfo.Paint

        'first check if the race names should be displayed
        If Not DisplayOssRaceNames Then Exit Sub

        'first calculate the point in GirdBox Coordinates where to start writing diagonal race names over Totals column labels
        FindAngledRaceNameStartPoint()
        ' If either indent is zero, nothing is drawn.
        If RaceNamesIndentX = 0 Or RaceNamesIndentY = 0 Then Exit Sub
        ' Short holds at most 32767, so a larger start coordinate raises OverflowException here.
        Dim X As Short = RaceNamesX
        Dim Y As Short = RaceNamesY
        Dim S As Integer
        Dim H As Integer
        Dim RacesAngle As Single
        Dim RacesplacementIncrement As Integer
        Dim TotalHeadAngle As Single
        Dim I As Short
        Dim DensX As Integer
        ' The heat drawn is the one stored in pnl_PaintS and pnl_PaintH, not
        ' CurrentlyDisplayedSession and CurrentlyDisplayedHeat.
        S = pnl_PaintS
        H = pnl_PaintH
        If Not Comp.TotalsOnly Then
            RacesplacementIncrement = pnl_PaintInc  'when rasesplacing evenly, use this
            RacesAngle = -20  'this angle for not evenly placing
            TotalHeadAngle = -20  'this is the angle in gridbox coordinates used for placing texts in totals columns
        Else  'if Totalsonly then all races names are placed a bit closer together and the angle is harded too
            ' The division gives a Double that is rounded to Integer with round-half-to-even: an
            ' increment of 25 gives 12, and 27 gives 14.
            RacesplacementIncrement = pnl_PaintInc / 2  'when placing races densly use half the normal increment
            RacesAngle = -25  'increae this angle a bit
            TotalHeadAngle = -20  'this is the angle in gridbox coordinates used for placing texts in totals columns
        End If
        ' Totals headings always use the full increment, even when race names are packed at half
        ' spacing.
        DensX = pnl_PaintInc
        If Comp.isSession(S) Then
            If Comp.isFirstSession(S) Then
                For I = 1 To Comp.OsxNumRaces(S, H)
                    WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                    ' WriteRacesWithAngle leaves its rotation and translation on the Graphics
                    ' object. Without this reset, the next name would be rotated and shifted on
                    ' top of the previous transform.
                    e.Graphics.ResetTransform()
                    X += RacesplacementIncrement
                Next
                ' The loop leaves X one race step past the last name. That step is taken back and
                ' replaced by DensX, so the first totals heading sits DensX right of the last race
                ' name. Example: start 100 and increment 12 with three races give names at 100,
                ' 112 and 124. X ends at 136, then goes back to 124, then to 124 plus DensX. With
                ' no races, X ends at start minus increment plus DensX.
                X -= RacesplacementIncrement
                X += DensX
                ' Each heading advances X by DensX only when it is drawn, so an absent optional
                ' column pulls the following headings left. The order of these calls is the
                ' left-to-right order of the headings.
                If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
                If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
                If Comp.isEF(S) Then
                    ' The TieBreak heading appears only in sessions where isEF is true and TBeF is
                    ' set for this heat.
                    If Comp.TBeF(H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Red, "TieBreak") : e.Graphics.ResetTransform() : X += DensX
                End If
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
                'Else not FirstSection
            Else
                For I = 1 To Comp.OsxNumRaces(S, H)
                    WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                    e.Graphics.ResetTransform()
                    X += RacesplacementIncrement
                Next
                X -= RacesplacementIncrement
                X += DensX
                If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
                If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T302) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T303) : e.Graphics.ResetTransform() : X += DensX
                If Comp.isEF(S) Then
                    If Comp.TBeF(H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Red, "TieBreak") : e.Graphics.ResetTransform() : X += DensX
                End If
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
            End If
        ElseIf Comp.isSemiFinal(S) Then
            For I = 1 To Comp.OsxNumRaces(S, H)
                WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                e.Graphics.ResetTransform()
                X += RacesplacementIncrement
            Next
            X -= RacesplacementIncrement
            X += DensX
            If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
            If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
            ' In semi-finals the txtF05T302 heading comes before txtF05T301, unlike in the other
            ' branches.
            If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T302) : e.Graphics.ResetTransform() : X += DensX
            WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
            If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T303) : e.Graphics.ResetTransform() : X += DensX
            WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
        Else    'This following code is for open class and Juniors only
            If Not Comp.hasDoubleFinal() Then
                For I = 1 To Comp.OsxNumRaces(S, H)
                    WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                    e.Graphics.ResetTransform()
                    X += RacesplacementIncrement
                Next
                X -= RacesplacementIncrement
                X += DensX
                If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
                If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
                If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T302) : e.Graphics.ResetTransform() : X += DensX
                If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T303) : e.Graphics.ResetTransform() : X += DensX
                ' Here TieBreak depends on TBeF alone, without the isEF check used for sessions.
                If Comp.TBeF(H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Red, "TieBreak") : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
            ElseIf Comp.isFirstDblFinal(S) Then
                For I = 1 To Comp.OsxNumRaces(S, H)
                    WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                    e.Graphics.ResetTransform()
                    X += RacesplacementIncrement
                Next
                X -= RacesplacementIncrement
                X += DensX
                If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
                If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
                If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T302) : e.Graphics.ResetTransform() : X += DensX
                If Comp.CFtoFinals Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T303) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
            Else  'if no isFirstDbLFinal()
                For I = 1 To Comp.OsxNumRaces(S, H)
                    WriteRacesWithAngle(e, X, Y, RacesAngle, Brushes.Black, Comp.OsxRaces(S, H, I))
                    e.Graphics.ResetTransform()
                    X += RacesplacementIncrement
                Next
                X -= RacesplacementIncrement
                X += DensX
                If Comp.TotalsOnly Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, "Total Race Points") : e.Graphics.ResetTransform() : X += DensX
                If Comp.OssUsePP(S, H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Black, txtF05T250) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T301) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T302) : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T303) : e.Graphics.ResetTransform() : X += DensX
                If Comp.TBeF(H) Then WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Red, "TieBreak") : e.Graphics.ResetTransform() : X += DensX
                WriteRacesWithAngle(e, X, Y, TotalHeadAngle, Brushes.Blue, txtF05T304) : e.Graphics.ResetTransform() : X += DensX
            End If
        End If

    End Sub

    Private Sub WriteRacesWithAngle(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal X As Integer, ByVal Y As Integer, ByVal xyAngle As Single, ByVal Colour As Brush, ByVal RaceName As String)
        'Allways call me with Race names as strings NOT in parentheses (). Parentesies when parsing strings like "Race 1" can be added inside this sub
        'A example on the procedure for writing with angles can be found on http://vb.net-informations.com/communications/vb-print-angles.htm
        Dim fnt_Race As System.Drawing.Font
        ' Pixel units keep the text 14 pixels high regardless of the display's DPI setting.
        fnt_Race = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Rotation is applied first and the translation is appended after it. The text turns about
        ' its own top-left corner and is then moved to (X, Y). With the default prepend order, the
        ' offset itself would be rotated about the panel origin. A negative angle turns the text
        ' counter-clockwise on screen, so names rise to the right.
        e.Graphics.RotateTransform(xyAngle)
        e.Graphics.TranslateTransform(X, Y, Drawing2D.MatrixOrder.Append)
        ' Position comes entirely from the transform, so the string is drawn at the origin.
        e.Graphics.DrawString(ValPrtTxt(RaceName), fnt_Race, Colour, 0, 0)
        fnt_Race.Dispose()
    End Sub

    Private Sub WriteDoNotUseWithAngle(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal X As Integer, ByVal Y As Integer, ByVal xyAngle As Single, ByVal Colour As Brush, ByVal RaceName As String)
        'This code with problems, use WriteRacesWithAngle instead
        ' Didn work, text was mirrorred when rotation beyond 90 degrees. Used WriteRacesWithAngle instead
    End Sub

    Private Sub FindAngledRaceNameStartPoint()
        'used by the pnl_OSS_Paint Sub
        Try
            ' The start point is the right edge of the first team name box plus X4 and the indent,
            ' and it sits RaceNamesIndentY above that box's top. If the box array or its first
            ' element is missing, the exception is caught and the start point becomes 0, 0.
            RaceNamesX = tbox_TeamID1(1).Location.X + tbox_TeamID1(1).Width + X4 + RaceNamesIndentX
            RaceNamesY = tbox_TeamID1(1).Location.Y - RaceNamesIndentY
        Catch ex As Exception
            RaceNamesX = 0
            RaceNamesY = 0
        End Try
    End Sub


    Private Sub Handler_pnl_TB_Paint(ByVal Sender As Object, ByVal e As PaintEventArgs)
    End Sub


    Private Sub Handler_RaceInputChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        ' The sender's Name must be two integers joined by a dot. The first part indexes the race
        ' and the second indexes the line. A name without a dot, or with non-numeric parts, throws
        ' here.
        Dim TextboxID As String = CType(Sender, System.Windows.Forms.TextBox).Name
        Dim TextboxIDsplit() As String
        TextboxIDsplit = TextboxID.Split(".")
        Dim CountL As Integer = CInt(TextboxIDsplit(0))
        Dim CountR As Integer = CInt(TextboxIDsplit(1))
        Dim S, H As Integer
        ' While this flag is False the change is ignored: nothing is checked, stored or saved.
        If tbox_RRE_ExecuteCode(CountL, CountR) = False Then Exit Sub
        S = CurrentlyDisplayedSession
        H = CurrentlyDisplayedHeat
        tbox_RRE(CountL, CountR).Text = VeryfyUserInputOSS(tbox_RRE(CountL, CountR).Text)
        Comp.OssRRE(S, H, CountL, CountR) = tbox_RRE(CountL, CountR).Text
        'Registrate that ther has been user entry. If so execute a total sum of all the entryboxes for this pilot in the heat
        'First clear all the position entrys, becose user is not selecting to update top 10
        For pL As Integer = 1 To Comp.OssNumLines(S, H)
            Comp.OssPos(S, H, pL) = ""
            tbox_Pos(pL).Text = ""
        Next
        'End of clearing all the position entrys
        'Sum up all the boxes belonging to the specified pilot for the specified heat and update the textbox in order to show the sum.
        xbtn_ViewResults(1).Enabled = False
        xbtn_ViewResults(2).Enabled = False
        btn_SortHeat.Enabled = False    'Disable sort button until user only clicks "Update Top10" button
        RegistrateOSSPanelUserInput(CountL, CountR)
        RacePointsEntered = True
        ' Every accepted entry is saved to the competition file at once.
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub Handler_TotalRaceInputChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        ' The Name must start with an integer before a dot; only that first part is used.
        Dim TextboxID As String = CType(Sender, System.Windows.Forms.TextBox).Name
        Dim TextboxIDsplit() As String
        TextboxIDsplit = TextboxID.Split(".")
        Dim CountL As Integer = CInt(TextboxIDsplit(0))
        Dim S, H As Integer
        ' While this flag is False the change is ignored: nothing is checked, stored or saved.
        If tbox_TRRE_ExecuteCode(CountL) = False Then Exit Sub
        S = CurrentlyDisplayedSession
        H = CurrentlyDisplayedHeat
        tbox_TRRE(CountL).Text = VeryfyUserInputOSS(tbox_TRRE(CountL).Text)
        Comp.OssTRRE(S, H, CountL) = tbox_TRRE(CountL).Text
        'Registrate that ther has been user entry. If so execute a total sum of all the entryboxes for this pilot in the heat
        'First clear all the position entrys, becose user is not selecting to update top 10
        Dim X As Integer
        For X = 1 To Comp.OssNumLines(S, H)
            Comp.OssPos(S, H, X) = ""
            tbox_Pos(X).Text = ""
        Next
        'End of clearing all the position entrys
        xbtn_ViewResults(1).Enabled = False
        xbtn_ViewResults(2).Enabled = False
        btn_SortHeat.Enabled = False    'Disable sort button until user only clicks "Update Top10" button
        RegistrateUserInput()
        RacePointsEntered = True
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub Handler_PP_Changed(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim TextboxID As String = CType(Sender, System.Windows.Forms.TextBox).Name
        Dim TextboxIDsplit() As String
        TextboxIDsplit = TextboxID.Split(".")
        Dim CountL As Integer = CInt(TextboxIDsplit(0))
        Dim S, H As Integer
        ' While this flag is False the change is ignored: nothing is checked or stored.
        If tbox_PP_ExecuteCode(CountL) = False Then Exit Sub
        S = CurrentlyDisplayedSession
        H = CurrentlyDisplayedHeat
        tbox_PP(CountL).Text = VeryfyUserInputOSS(tbox_PP(CountL).Text)
        Comp.OssPP(S, H, CountL) = tbox_PP(CountL).Text
        'When user changes PP update/add up the specified lines total Race point at the bottom of the calculation table
        CloseRaceOrPP("PP", 0)
        RegistrateUserInputPP(S, H, CountL)
        RacePointsEntered = True
        ' Setting Text above moves the caret to the start. Refocusing with a caret at 9 puts it
        ' back at the end for entries of up to nine characters, since TextBox limits a larger
        ' start to the text length.
        tbox_PP(CountL).Focus()
        tbox_PP(CountL).SelectionStart = 9
    End Sub

    Private Sub Handler_TotalsInputChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("Do not use any more. This is Old Code")
    End Sub

    Private Sub Handler_RaceInputChanged_OLD(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        'This code is not used becose it places all dirrerent types of user inputs under same control
        'To find out what type of user inut stands behind the triggering "TextBox", i have made different handles for each diffretent type of inputs
    End Sub

    Private Sub Handler_PP_Changed_OLD(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        'This code is not used becose it places all dirrerent types of user inputs under same control
        'To find out what type of user inut stands behind the triggering "TextBox", i have made different handles for each diffretent type of inputs
    End Sub

    Private Sub Handler_btn_TestFill1Race_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim RowCounter As Integer
        Dim RaceCounter As Integer = 0
        Dim S, H, R As Integer
        Dim CountNum As Double = 0
        S = CurrentlyDisplayedSession
        H = CurrentlyDisplayedHeat
        R = OpenRaceNum2(S, H)
        ' RaceCounter starts at 0 in this routine, so it becomes 1 below unless the heat has no
        ' lines.
        If RaceCounter = Comp.OssNumLines(S, H) Then RaceCounter = 0
        RaceCounter += 1
        ' Odd heats fill the lines with 1, 2, 3 and so on. With tp_SplitPointTesting each step
        ' adds 1.1, giving 1.1, 2.2, 3.3.
        If Not isEvenNumber(H) Then
            For RowCounter = 1 To Comp.OssNumLines(S, H)
                CountNum += 1
                If tp_SplitPointTesting Then CountNum += 0.1
                tbox_RRE(R, RowCounter).Text = CStr(CountNum)
                Comp.OssRRE(S, H, R, RowCounter) = CStr(CountNum)
            Next
            ' PerformClick raises Click only when the button is visible and enabled, so this
            ' closes the race only if its close button is shown.
            btn_CloseRace(R).PerformClick()
        Else
            CountNum = RaceCounter
            For RowCounter = 1 To Comp.OssNumLines(S, H)
                tbox_RRE(R, RowCounter).Text = CStr(CountNum)
                Comp.OssRRE(S, H, R, RowCounter) = CStr(CountNum)
                If CountNum = Comp.OssNumLines(S, H) Then CountNum = 0
                CountNum += 1
                If tp_SplitPointTesting Then CountNum += 0.1
            Next
            btn_CloseRace(R).PerformClick()
        End If
        RegistratePanelAutoInput(S, H)
        RacePointsEntered = True
    End Sub

    Private Sub Handler_btn_TestFillAllRaces_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim RowCounter As Integer
        Dim RaceCounter As Integer = 0
        Dim S, H, R As Integer
        S = CurrentlyDisplayedSession
        H = CurrentlyDisplayedHeat
        Dim CountNum As Double
        If Not isEvenNumber(H) Then
            For R = 1 To Comp.OsxNumRaces(S, H)
                ' Each race column starts again from 1.
                CountNum = 0
                For RowCounter = 1 To Comp.OssNumLines(S, H)
                    CountNum += 1
                    If tp_SplitPointTesting Then CountNum += 0.1
                    tbox_RRE(R, RowCounter).Text = CStr(CountNum)
                    Comp.OssRRE(S, H, R, RowCounter) = CStr(CountNum)

                Next
                btn_CloseRace(R).PerformClick()
            Next
        Else
            ' Even heats shift the values race by race and wrap to 1 after reaching the number of
            ' lines. With four lines, race 1 gets 1, 2, 3, 4; race 2 gets 2, 3, 4, 1; race 3 gets
            ' 3, 4, 1, 2.
            For R = 1 To Comp.OsxNumRaces(S, H)
                If RaceCounter = Comp.OssNumLines(S, H) Then RaceCounter = 0
                RaceCounter += 1
                CountNum = RaceCounter
                If tp_SplitPointTesting Then CountNum += 0.1
                For RowCounter = 1 To Comp.OssNumLines(S, H)
                    tbox_RRE(R, RowCounter).Text = CStr(CountNum)
                    Comp.OssRRE(S, H, R, RowCounter) = CStr(CountNum)
                    If CountNum = Comp.OssNumLines(S, H) Then CountNum = 0
                    CountNum += 1
                    If tp_SplitPointTesting Then CountNum += 0.1
                Next
                btn_CloseRace(R).PerformClick()
            Next
        End If
        RegistratePanelAutoInput(S, H)
        RacePointsEntered = True
    End Sub

    Private Sub Handler_btn_TestFill1Race_Click_NOTUSED(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub SetRaceColumnOpen(ByVal S As Integer, ByVal H As Integer, ByVal R As Integer)
        'First make the text boxes writable
        Dim X As Integer
        For X = 1 To Comp.OssNumLines(S, H)
            tbox_RRE(R, X).ReadOnly = False
            tbox_RRE(R, X).TabStop = True
            tbox_RRE(R, X).BackColor = ColorInputBoxOpen
        Next
        btn_CloseRace(R).Visible = True
        btn_CloseRace(R).Enabled = True
        'Set the Race access status: Open
        Comp.OssRS(S, H, R) = RaceStatus.Open
        btn_CloseRace(R).Visible = True
        WriteCompFile(sp_CompFileName)
        'finally make the text textbox the focus point, that is make the point at witch user starts entering data by setting focus
        tbox_RRE(R, 1).Focus()
    End Sub

    Private Sub SetRaceColumnClose(ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, Optional ByVal SetStatus As Boolean = True)
        Dim X As Integer
        For X = 1 To Comp.OssNumLines(S, H)
            tbox_RRE(R, X).ReadOnly = True
            tbox_RRE(R, X).TabStop = False
            tbox_RRE(R, X).BackColor = ColorInputBoxClosed
        Next
        btn_CloseRace(R).Visible = False
        ' With SetStatus False the column is locked on screen only. The stored status is left as
        ' it was, and the file is still written.
        If SetStatus Then Comp.OssRS(S, H, R) = RaceStatus.Closed   'Make sure to rewrite race state after a clear/delete race
        WriteCompFile(sp_CompFileName)
    End Sub

    Private Sub SetRaceColumnNotOpenedYet(ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, Optional ByVal SetStatus As Boolean = True)
        Dim X As Integer
        For X = 1 To Comp.OssNumLines(S, H)
            tbox_RRE(R, X).ReadOnly = True
            tbox_RRE(R, X).TabStop = False
            ' Races not yet opened look the same as closed ones; only the stored status differs.
            tbox_RRE(R, X).BackColor = ColorInputBoxClosed
        Next
        btn_CloseRace(R).Visible = False
        If SetStatus Then Comp.OssRS(S, H, R) = RaceStatus.NotOpenedYet   'Make sure to rewrite race state after a clear/delete race
        WriteCompFile(sp_CompFileName)
    End Sub


    Private Sub CheckRaceColumns_OLD(ByVal S As Integer, ByVal H As Integer)
        MsgBox("Entering Sub CheckRaceColumns.")
    End Sub

    Private Sub SetRaceColumnOpen_OLD(ByVal S As Integer, ByVal H As Integer, ByVal R As Integer)
        'Not more used
    End Sub

    Private Sub SetRaceColumnClose_OLD(ByVal S As Integer, ByVal H As Integer, ByVal R As Integer)
        'Not more used
    End Sub

    Private Sub AddUpOneLine(ByVal S As Integer, ByVal H As Integer, ByVal L As Integer, ByVal AddType As String)
        'If AddType = "Both" the subroutine will calucate top points for the specified line. If AddType = "BackGroundOnly", it will be added to both total sum in
        'all current displayed form, in addution to the backgroung raceData (the numbers in Comp-File)
        'First check the algjorithem ia faulty argument
        Dim R As Integer
        Dim SumX As Single = 0
        If AddType <> "Both" And AddType <> "BackGroundOnly" Then
            MsgBox("Error in AddUpOneLine, invalied AddType: " & AddType)
        End If
        ' The AddType argument is replaced here, so only the displayed session and heat update the
        ' textboxes. Any other heat updates Comp only. The message above does not stop the
        ' routine.
        If S = CurrentlyDisplayedSession And H = CurrentlyDisplayedHeat Then
            AddType = "Both"
        Else
            AddType = "BackGroundOnly"
        End If

        If Not Comp.TotalsOnly Then   'Added function 08.06.2015
            'Update/Add up the specified lines "Total Race Sum" at the bottom of the calcultion grid
            SumX = 0
            ' Each RRS cell holds the running sum of the entries up to that race. An empty entry
            ' leaves its RRS cell empty, but the sum carries on: entries 3, empty, 5 give 3,
            ' empty, 8.
            For R = 1 To Comp.OsxNumRaces(S, H)
                If Comp.OssRRE(S, H, R, L) <> "" Then
                    SumX += Text2Single(Comp.OssRRE(S, H, R, L))
                    If AddType <> "BackGroundOnly" Then tbox_RRS(R, L).Text = CStr(SumX)
                    Comp.OssRRS(S, H, R, L) = CStr(SumX)
                Else
                    If AddType <> "BackGroundOnly" Then tbox_RRS(R, L).Text = ""
                    Comp.OssRRS(S, H, R, L) = ""
                End If
            Next ' End of one lines of R: Race Number And One line of RRE-Race Race point Entry
        ElseIf Comp.TotalsOnly Then
            ' In totals-only mode the single entered total is the sum, and RRS is not touched.
            SumX = Text2Single(Comp.OssTRRE(S, H, L))
        End If
        'Deduct a PP if existing
        If Comp.OssUsePP(S, H) Then
            ' PP is subtracted before the total is stored. Example: races summing to 12 with a PP
            ' of 2 give a total of 10.
            SumX -= Text2Single(Comp.OssPP(S, H, L))
        End If
        'Update TotSum
        If AddType <> "BackGroundOnly" Then tbox_Totals(L).Text = CStr(SumX)
        ' OssTotal never includes CF. The CF-added sum is kept only in OssGT, and only when hasGT
        ' is true. Example: total 10 and CF 4 give GT 14. When hasCF is true, OssCF must hold a
        ' number, since CSng raises InvalidCastException on an empty string.
        Comp.OssTotal(S, H, L) = CStr(SumX)
        'Add up CF if exists
        If Comp.hasCF(S) Then SumX += CSng(Comp.OssCF(S, H, L))
        'Add up Gate (last heat) totals if exists
        If Comp.hasGT(S) Then
            If AddType <> "BackGroundOnly" Then tbox_GT(L).Text = CStr(SumX)
            Comp.OssGT(S, H, L) = CStr(SumX)
        End If
        'Write data to file
        WriteCompFile(sp_CompFileName)
    End Sub


End Class
