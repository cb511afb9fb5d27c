''' <summary>
''' Helpers of the score sheet form (frm_OSS): number conversions of the result texts, text widths
''' of controls, the layout of the main panels, form release, redraw control and test logging.
''' </summary>
Partial Public Module M4

    ''' <summary>
    ''' A result text as a number; "." and "," are both read as the decimal separator. Empty or
    ''' invalid text gives 0.
    ''' </summary>
    Public Function GPC_StrToDbl(ByVal text As String) As Double
        Dim pValue As Double
        If text Is Nothing OrElse Not Double.TryParse(text.Trim.Replace(","c, "."c), Globalization.NumberStyles.Float,
                                                       Globalization.CultureInfo.InvariantCulture, pValue) Then Return 0
        Return pValue
    End Function

    ''' <summary>
    ''' A whole number text (position, group number) as an Integer. Empty or invalid text gives 0.
    ''' </summary>
    Public Function GPC_StrToInt(ByVal text As String) As Integer
        Dim pValue As Integer
        If text Is Nothing OrElse Not Integer.TryParse(text.Trim, pValue) Then Return 0
        Return pValue
    End Function

    Public Function Text2Double(ByVal text As String) As Double
        Return GPC_StrToDbl(text)
    End Function

    Public Function GPC_StrToSng(ByVal text As String) As Single
        Return CSng(GPC_StrToDbl(text))
    End Function

    Public Function Text2Single(ByVal text As String) As Single
        Return GPC_StrToSng(text)
    End Function

    ''' <summary>
    ''' Width in pixels of the control's text drawn in its font.
    ''' </summary>
    Public Function ControlTextWidth(ByVal ctrl As Control) As Integer
        Return TextRenderer.MeasureText(ctrl.Text, ctrl.Font).Width
    End Function

    ''' <summary>
    ''' Width a button needs to show its whole caption: the text, its padding and the border.
    ''' </summary>
    Public Function FindButtonWidth(ByVal btn As Button) As Integer
        Return ControlTextWidth(btn) + btn.Padding.Horizontal + 16
    End Function

    ''' <summary>
    ''' Width a group box needs to show its whole caption inside the frame.
    ''' </summary>
    Public Function FindGroupboxWidth(ByVal gbox As GroupBox) As Integer
        Return ControlTextWidth(gbox) + 20
    End Function

    ''' <summary>
    ''' Width of an auto-sized label with its present text, also before it is laid out.
    ''' </summary>
    Public Function FindLabelWidth(ByVal lbl As Label) As Integer
        Return lbl.PreferredWidth
    End Function

    ''' <summary>
    ''' Width a text box needs to show text in its font, borders included.
    ''' </summary>
    Public Function FindControlLength2(ByVal ctrl As Control, ByVal text As String) As Integer
        Return TextRenderer.MeasureText(text, ctrl.Font).Width + 10
    End Function

    ''' <summary>
    ''' Lays out the main panels of a form: the header on top, below it the control panel when it is
    ''' shown, and the data panel filling the rest of the window. "High" hides the control panel so
    ''' the data starts right below the header, "Low" shows it, and "Auto" keeps it as it is. The
    ''' header and control panel keep their heights; all three get the width of the window.
    ''' </summary>
    Public Sub ReConfMainPanels2(ByVal formName As String, ByVal firstTime As Boolean, ByVal newFormDataStart As String,
                                 ByVal form As Form, ByVal pnl_FormHeader As Panel, ByVal pnl_FormCtrl As Panel,
                                 ByVal pnl_FormData As Panel)
        Dim pWidth As Integer = form.ClientSize.Width - 2 * spPanelDataMargin
        Dim pTop As Integer

        If newFormDataStart = "High" Then pnl_FormCtrl.Visible = False
        If newFormDataStart = "Low" Then pnl_FormCtrl.Visible = True

        form.SuspendLayout()
        pnl_FormHeader.SetBounds(spPanelDataMargin, spPanelDataMargin, pWidth, pnl_FormHeader.Height)
        pTop = pnl_FormHeader.Bottom + spPanelDataMargin
        If pnl_FormCtrl.Visible Then
            pnl_FormCtrl.SetBounds(spPanelDataMargin, pTop, pWidth, pnl_FormCtrl.Height)
            pTop = pnl_FormCtrl.Bottom + spPanelDataMargin
        End If
        ' The data panel keeps at least 100 px when the window is very small.
        pnl_FormData.SetBounds(spPanelDataMargin, pTop, pWidth,
                               Math.Max(100, form.ClientSize.Height - pTop - spPanelDataMargin))
        form.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Closes open forms of unit (the first index of Frm) whose flag is set; the six flags stand
    ''' for the forms 3 to 8 (Participants, Draw, Score Sheet, Labels, Arena Party, Assistant
    ''' Referees). The calling form, named formName, is never closed here.
    ''' </summary>
    Public Sub ReleaseOpenForms1(ByVal formName As String, ByVal unit As Integer,
                                 ByVal close3 As Boolean, ByVal close4 As Boolean, ByVal close5 As Boolean,
                                 ByVal close6 As Boolean, ByVal close7 As Boolean, ByVal close8 As Boolean)
        Dim pClose() As Boolean = {close3, close4, close5, close6, close7, close8}
        ' Last form first, as when all forms are closed.
        For n As Integer = sp_TotNumFormsInSlot To 3 Step -1
            If pClose(n - 3) AndAlso Frm(unit, n) IsNot Nothing AndAlso Frm(unit, n).Name <> formName Then
                Frm(unit, n).Close()
                If Frm(unit, n) IsNot Nothing AndAlso Frm(unit, n).IsDisposed Then SetThisFormToNothing(n)
            End If
        Next
    End Sub

    ''' <summary>
    ''' As ReleaseOpenForms1, called by a form that closes itself right after.
    ''' </summary>
    Public Sub ReleaseOpenForms2(ByVal formName As String, ByVal unit As Integer,
                                 ByVal close3 As Boolean, ByVal close4 As Boolean, ByVal close5 As Boolean,
                                 ByVal close6 As Boolean, ByVal close7 As Boolean, ByVal close8 As Boolean)
        ReleaseOpenForms1(formName, unit, close3, close4, close5, close6, close7, close8)
    End Sub

    ''' <summary>
    ''' The MDI client area of the main window F0, which holds the child forms.
    ''' </summary>
    Public ReadOnly Property MyMdiClient As MdiClient
        Get
            Return F0.Controls.OfType(Of MdiClient)().FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Managed stand-in for the user32 call, which Mono lacks. Only WM_SETREDRAW is handled:
    ''' wParam 0 suspends the layout of the control with handle hWnd, any other value resumes it.
    ''' </summary>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim pCtrl As Control = Control.FromHandle(hWnd)
        If pCtrl Is Nothing OrElse wMsg <> WM_SETREDRAW Then Return 0
        If wParam = 0 Then
            pCtrl.SuspendLayout()
        Else
            pCtrl.ResumeLayout(True)
            ' The Refresh that follows repaints every window below on Windows, but only the first level under Mono.
            InvalidateAll(pCtrl)
        End If
        Return 1
    End Function

    Private Sub InvalidateAll(ByVal ctrl As Control)
        ctrl.Invalidate()
        For Each pChild As Control In ctrl.Controls
            InvalidateAll(pChild)
        Next
    End Sub

    ''' <summary>
    ''' Cleans a typed race result, penalty or total: keeps the digits and the first decimal
    ''' separator ("." or ","), written as the separator of the current culture so that the value
    ''' converts as a number. For example "3,5x" gives "3.5" in an English culture.
    ''' </summary>
    Public Function VeryfyUserInputOSS(ByVal text As String) As String
        Dim pSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim pResult As New System.Text.StringBuilder
        Dim pHasSeparator As Boolean = False
        For Each pChar As Char In If(text, "")
            If Char.IsDigit(pChar) Then
                pResult.Append(pChar)
            ElseIf (pChar = "."c OrElse pChar = ","c) AndAlso Not pHasSeparator Then
                If pResult.Length = 0 Then pResult.Append("0"c)
                pResult.Append(pSeparator)
                pHasSeparator = True
            End If
        Next
        Return pResult.ToString
    End Function

    Public Function isEvenNumber(ByVal number As Integer) As Boolean
        Return number Mod 2 = 0
    End Function

    ''' <summary>
    ''' Letter of heat heatNum of the last final: A, B, C... from the first heat when forward,
    ''' else from the last heat.
    ''' </summary>
    Public Function FinalLetter2(ByVal forward As Boolean, ByVal heatNum As Integer) As String
        Return Mid(Comp.FinalCharSequence(forward, Comp.OssNumHeats(Comp.LastFinal())), heatNum, 1)
    End Function

    ''' <summary>
    ''' Test logging of the score sheet (tp_FormsTestOSS): one line in FormsTest.log when a routine
    ''' starts (isStart) or ends, with the session and heat it works on.
    ''' </summary>
    Public Sub LogActiveSubOSS(ByVal isStart As Boolean, ByVal className As String, ByVal subName As String,
                               ByVal s As Integer, ByVal h As Integer)
        LogActiveSub2(className, subName, isStart, "Session " & s & ", Heat " & h, Not isStart, "")
    End Sub

    ''' <summary>
    ''' Tooltip of the control button while the score sheet fills the window (control panel hidden).
    ''' </summary>
    Public Function ShowControlsMsgHigh() As String
        Return "Click here (or press Page Down) to show the control panel" & vbCrLf &
               "with the print, heat and option buttons."
    End Function

    ''' <summary>
    ''' Tooltip of the control button while the control panel is shown.
    ''' </summary>
    Public Function ShowControlsMsgLow() As String
        Return "Click here (or press Page Up) to hide the control panel" & vbCrLf &
               "and give the score sheet the whole window."
    End Function

End Module
