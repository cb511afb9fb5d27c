' Lets the operator close tie-break groups on two tie-break panels and writes panel snapshots to
' text files. The button handlers read the panel and group numbers from the clicked button's Name
' and pass them on. ProcessTieBreakOK2 checks and confirms the close, locks the group's controls
' and sorts its entries by position. It then writes the resolved order into the session's
' pre-result list, refreshes the names in later finals and saves the competition file. State is
' shared through the TB_ arrays, indexed (panel, group[, entry]) from 1, which
' ReDimPreserveTBArrays grows without losing existing entries.
Partial Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Back colour given to a tie-break panel once every group on it has been processed.
    ''' </summary>
    Private ColorPanelClosed As System.Drawing.Color

    ''' <summary>
    ''' One string per (panel, group), resized together with the other per-group TB arrays in
    ''' ReDimPreserveTBArrays.
    ''' </summary>
    Private TB_StartLowestFinal(,) As String

    Private Sub Handler_btn_TieBreakOK2(ByVal Sender As Object, ByVal e As System.EventArgs)
        ' The button Name holds "panel.group", so "2.3" gives panel 2, group 3; a Name without a
        ' dot or with non-numeric parts throws at the index or at CInt.
        Dim PanelTBGroup As String = CType(Sender, System.Windows.Forms.Button).Name
        Dim PanelAndGroup() As String = PanelTBGroup.Split(".")
        Dim xPanel, xTBGroup As Integer
        xPanel = CInt(PanelAndGroup(0))
        xTBGroup = CInt(PanelAndGroup(1))

        ProcessTieBreakOK2(xPanel, xTBGroup)
    End Sub

    Private Sub Handler_btn_TieBreakPrint(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim TBPanelnumber As Integer
        ' The print button's Name is just the panel number.
        TBPanelnumber = CInt(CType(Sender, System.Windows.Forms.Button).Name)
        Try
            ' A failure here is only reported; if the folder is then missing, CreateText below
            ' throws.
            Dim mydir As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(M12.spFullPrintFolderName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' CreateText truncates an existing file, so each manual print replaces the previous
        ' TieBreakPanelN.txt.
        Dim objStreamWriter As System.IO.StreamWriter

        'Pass a string in to CreateText
        objStreamWriter = System.IO.File.CreateText(M12.spFullPrintFolderName & "TieBreakPanel" & TBPanelnumber & ".txt")

        For TBG As Integer = 1 To TB_NumGroups(TBPanelnumber)
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine("**********************************")
            objStreamWriter.WriteLine("TB group " & TBG & ":")
            For TPI As Integer = 1 To TB_NumTPIinGroups(TBPanelnumber, TBG)
                Dim LineOfText As String
                objStreamWriter.WriteLine("")
                ' Fixed-width columns: Left(…, 8) puts the name at column 9, and Left(…, 30) keeps
                ' 22 name characters before two spaces and the points. For example, position "3"
                ' and name "Smith" give "  3     Smith" padded to 30 characters, then "  45".
                LineOfText = "  " & CBox_TB_Pos(TBPanelnumber, TBG, TPI).Text & "           "
                LineOfText = Microsoft.VisualBasic.Left(LineOfText, 8) & lbl_TB_Name(TBPanelnumber, TBG, TPI).Text & "                                 "
                LineOfText = Microsoft.VisualBasic.Left(LineOfText, 30) & "  " & lbl_TB_Points(TBPanelnumber, TBG, TPI).Text
                objStreamWriter.WriteLine(LineOfText)
            Next
        Next
        objStreamWriter.Close()


        MsgBox("The displayed TieBreak Panel has been printed", MsgBoxStyle.Information, Title:="TB Panel " & TBPanelnumber & " printed")

    End Sub

    Private Sub PrintTieBreakPanel(ByVal xPanel As Integer, ByVal WithResults As Boolean)
        ' Snapshots are written only in auto-test mode; otherwise nothing happens.
        If M12.tpAutoTest = False Then
            Exit Sub
        End If

        Dim Status As String
        Status = ""
        'Read value from HD temp file
        Try
            ' If the file is missing or unreadable, Status stays the empty string and execution
            ' continues.
            Using sr As New System.IO.StreamReader("D:\AutoTestTemp\OSSupdate.txt")
                Status = sr.ReadLine()
            End Using
        Catch e As Exception

        End Try

        'We must find out what fileXX.txt is next availiable
        Dim FileNotPrinted As Boolean = False
        Dim counter As Integer
        counter = 0

        Dim latestStatus As String = ""

        ' The suffix separates snapshots taken before resolution ("_Empty") from those taken after
        ' closing ("_Finished").
        If WithResults Then
            latestStatus = "_Finished"
        Else
            latestStatus = "_Empty"
        End If

        Try
            Dim mydir As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(M12.spFullPrintFolderName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Probes _v1, _v2, … until a name does not exist on disk, so earlier snapshots are never
        ' overwritten; if _v1 and _v2 exist, counter ends at 3.
        Do While FileNotPrinted = False
            counter = counter + 1
            Dim TestFile As New System.IO.FileInfo(M12.spFullPrintFolderName & "TieBreakPanel" & xPanel & latestStatus & "_v" & counter & ".txt")
            If TestFile.Exists = False Then
                FileNotPrinted = True
            End If
        Loop

        Dim objStreamWriter As System.IO.StreamWriter


        'Pass a string in to CreateText
        objStreamWriter = System.IO.File.CreateText(M12.spFullPrintFolderName & "TieBreakPanel" & xPanel & latestStatus & "_v" & counter & ".txt")

        Dim txt1 As String
        ' The header line records the panel, the version number and whether results were included.
        txt1 = "This file containes a snapshot of Tie-Break panel " & xPanel & " - (v" & counter
        If WithResults Then
            txt1 = txt1 & ", Resolved)."
        Else
            txt1 = txt1 & ", Empty)."
        End If
        objStreamWriter.WriteLine(txt1)

        ' Same column layout as Handler_btn_TieBreakPrint, so manual prints and snapshots can be
        ' compared line by line.
        For TBG As Integer = 1 To TB_NumGroups(xPanel)
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine("**********************************")
            objStreamWriter.WriteLine("TB group " & TBG & ":")
            For TPI As Integer = 1 To TB_NumTPIinGroups(xPanel, TBG)
                Dim LineOfText As String
                objStreamWriter.WriteLine("")
                LineOfText = "  " & CBox_TB_Pos(xPanel, TBG, TPI).Text & "           "
                LineOfText = Microsoft.VisualBasic.Left(LineOfText, 8) & lbl_TB_Name(xPanel, TBG, TPI).Text & "                                 "
                LineOfText = Microsoft.VisualBasic.Left(LineOfText, 30) & "  " & lbl_TB_Points(xPanel, TBG, TPI).Text
                objStreamWriter.WriteLine(LineOfText)
            Next
        Next
        objStreamWriter.Close()

    End Sub

    Private Sub ProcessTieBreakOK(ByVal xPanel As Integer)

        MsgBox("Do Not Run")

        End

    End Sub


    ''' <summary>
    ''' Closes one tie-break group once every entry has a position and the close is confirmed, then
    ''' spreads the resolved order into the session ranking and the later finals.
    ''' </summary>
    Private Sub ProcessTieBreakOK2(ByVal xPanel As Integer, ByVal TBG As Integer)
        Dim TPI As Integer
        Dim Result As String
        Dim CloseConfirmed As Boolean

        '*** Parameters to be set before each MSGBOX window *
        Dim title As String
        Dim Prompt As String
        Dim WarningText As String
        Dim LimitedText As String
        Dim CriticalText As String
        Dim InputText As String
        Dim PromptText As String

        ' A panel other than 1 or 2 is only reported, and processing continues.
        If Not (xPanel = 1) And Not (xPanel = 2) Then
            MsgBox("Internal ERROR in ProcessTieBreakOK!")
        End If

        ' The first empty position stops the close before any state changes.
        For TPI = 1 To TB_NumTPIinGroups(xPanel, TBG)
            If CBox_TB_Pos(xPanel, TBG, TPI).Text = "" Then
                MsgBox("You must fill in all the Tie-break positions before Closing this Tie Break group!")
                Exit Sub
            End If
        Next

        CloseConfirmed = False
        Title = "Closing a Tie Break Group"
        WarningText = "                 **** WARNING! ****" & vbCrLf & vbCrLf
        LimitedText = "You are about to close a Tie Break group" & vbCrLf & vbCrLf
        CriticalText = "Once this Tie Break group is closed you will not be able to do any changes to the Tie Break results entered." & vbCrLf & vbCrLf
        InputText = "Be certain that ALL info entered, are approved by the referee before closing." & vbCrLf & vbCrLf
        PromptText = "Write 'CLOSE' and press OK to CLOSE the Tie Break group."

        ' In test mode the typed confirmation is skipped.
        If Comp.OSSTestMode Then
            CloseConfirmed = True
        Else
            Prompt = WarningText & LimitedText & CriticalText & InputText & PromptText
            Result = InputBox(Prompt, Title)
            ' Matching is case-insensitive on the whole text, so "CLOSE" and "close" both confirm.
            ' Cancel returns an empty string, which does not confirm.
            If Result.ToLower = "close" Then
                CloseConfirmed = True
            End If
        End If

        If CloseConfirmed = False Then
            Exit Sub
        End If

        ' Runs before the sort below, which reads TB_Pos and TB_UnitID.
        RegistrateTBUserInput(xPanel)

        For TPI = 1 To TB_NumTPIinGroups(xPanel, TBG)
            CBox_TB_Pos(xPanel, TBG, TPI).Enabled = False
        Next
        ' Read by the all-groups-processed check further down to decide whether the whole panel
        ' closes.
        TB_Processed(xPanel, TBG) = True
        lbl_TBG_Status(xPanel, TBG).Text = GetTBGStatus(True)
        lbl_TBG_Status(xPanel, TBG).ForeColor = GetTBGStatusForeColor(True)

        ' Disabling the button stops the same group from being closed a second time.
        btn_TieBreakOK2(xPanel, TBG).Enabled = False

        'Sort the TPI numbers according to TB_Pos in ascending order in case this group was processed before in wrong order.
        'Use the Bubble Sorting algorithm
        Dim Sorted As Boolean
        Dim a As Integer
        Dim temp1, temp2 As String
        Sorted = False
        ' Bubble sort on the numeric value of TB_Pos, swapping TB_UnitID in step so each unit
        ' keeps its position. CInt makes "10" sort after "9". Positions 3,1,2 become 1,3,2 and
        ' then 1,2,3 in the first pass; a second pass with no swaps ends the loop.
        Do While Not Sorted
            Sorted = True
            For a = 1 To TB_NumTPIinGroups(xPanel, TBG) - 1
                If CInt(TB_Pos(xPanel, TBG, a)) > CInt(TB_Pos(xPanel, TBG, a + 1)) Then
                    Sorted = False
                    temp1 = TB_Pos(xPanel, TBG, a)
                    temp2 = TB_Pos(xPanel, TBG, a + 1)
                    TB_Pos(xPanel, TBG, a) = temp2
                    TB_Pos(xPanel, TBG, a + 1) = temp1
                    temp1 = TB_UnitID(xPanel, TBG, a)
                    temp2 = TB_UnitID(xPanel, TBG, a + 1)
                    TB_UnitID(xPanel, TBG, a) = temp2
                    TB_UnitID(xPanel, TBG, a + 1) = temp1
                End If
            Next
        Loop

        ' Redisplays the group in sorted order, with names looked up from the sorted unit IDs.
        For TPI = 1 To TB_NumTPIinGroups(xPanel, TBG)
            CBox_TB_Pos(xPanel, TBG, TPI).Text = TB_Pos(xPanel, TBG, TPI)
            lbl_TB_Name(xPanel, TBG, TPI).Text = Comp.UnitName(TB_UnitID(xPanel, TBG, TPI))
        Next

        Dim Session As Integer
        ' Panel 1 works on the last regular session. Panel 2 works on the same session when there
        ' are no semifinals, or the one after it when there is one semifinal. Any other case
        ' leaves Session at 0 after the message.
        Select Case xPanel
            Case 1
                Session = Comp.NumSessions

            Case 2
                Select Case Comp.NumSemiFinals
                    Case 0
                        Session = Comp.NumSessions    'There is ONLY ONE Session in a Comp with no SemiFinals
                    Case 1
                        Session = Comp.NumSessions + Comp.NumSemiFinals  'There is TWO Session in a Comp with SemiFinal
                    Case Else
                        MsgBox("Error in ProcessTieBreakOK")
                End Select
            Case Else
                MsgBox("Error in ProcessTieBreakOK")
        End Select

        'Copy the results to SesPreStartEndResultUnitID

        Dim CopyResults(Comp.OssNumTPI(Session)) As String
        For TPI = 1 To Comp.OssNumTPI(Session)
            CopyResults(TPI) = SesPreResUnitID(Session, TPI)
        Next

        'Use the first TPI to find the start location
        Dim StartLocationTemp As Double

        StartLocationTemp = 0
        ' Finds the first ranking slot whose unit's points equal the points shown for the group's
        ' first entry. It overwrites that slot and the following slots with the sorted units, so
        ' tied units must sit in consecutive slots. For example, a 3-unit group at 45 points with
        ' the first 45 in slot 4 fills slots 4, 5 and 6. If no slot matches, the ranking is left
        ' unchanged.
        For StartLocation As Integer = 1 To Comp.OssNumTPI(Session)
            If (CDbl(Comp.OssGTorTotal(SesPreResUnitID(Session, StartLocation), Session)) = CDbl(lbl_TB_Points(xPanel, TBG, 1).Text)) Then
                For TPI = 1 To TB_NumTPIinGroups(xPanel, TBG)
                    SesPreResUnitID(Session, StartLocation + (TPI - 1)) = TB_UnitID(xPanel, TBG, TPI)
                Next
                Exit For
            End If
        Next

        Dim AllProccessed As Boolean
        ' Panel 1 fills the semifinal names, skipped when lower finals are used and semifinals
        ' have started, and with lower finals also fills the final names. Panel 2 fills the final
        ' names and, with lower finals, recalculates the B final.
        If xPanel = 1 Then
            If Comp.LowerFinals = False Then
                PopulateTPISemiFinalNames5()
            Else
                If Comp.SemiFinalsStarted() = False Then
                    PopulateTPISemiFinalNames5()
                End If
                PopulateTPIFinalNames6(xPanel, TBG)
            End If
        ElseIf xPanel = 2 Then
            PopulateTPIFinalNames6(xPanel, TBG)
            If Comp.LowerFinals Then
                CalculateBfinal()
            End If
        End If

        ' The panel closes only when every group on it is processed; one open group keeps it open.
        AllProccessed = True
        For TBGtemp As Integer = 1 To TB_NumGroups(xPanel)
            If TB_Processed(xPanel, TBGtemp) = False Then
                AllProccessed = False
            End If
        Next
        If AllProccessed Then

            Select Case xPanel
                Case 1

                Case 2

                Case Else
                    MsgBox("Invalied value for xPanel: " & xPanel)
            End Select

            ' Marks the panel closed, recolours it and reloads it so the display matches the
            ' closed state.
            TB_Status(xPanel) = TBStatus.Closed
            pnl_TB(xPanel).BackColor = ColorPanelClosed
            LoadTieBreak(xPanel)
        End If
        ' Results are persisted after every group close, not only when the whole panel closes.
        WriteTB1TB2ToClass()
        ' Write to Competition CFG file
        WriteCompFile(sp_CompFileName)

        ' In auto-test mode a resolved snapshot is written after each close.
        If M12.tpAutoTest Then
            PrintTieBreakPanel(xPanel, True)
        End If
    End Sub

    ''' <summary>
    ''' Grows the per-group and per-entry TB arrays so that group xTBGroup and entry xNumTPI fit.
    ''' The panel dimension stays fixed at 2. Existing values are copied through temporary arrays,
    ''' because VB's ReDim Preserve can only change the last dimension of a multi-dimensional array.
    ''' </summary>
    Private Sub ReDimPreserveTBArrays(xTBGroup As Integer, xNumTPI As Integer)
        Dim Dim1 As Integer
        Dim Dim2 As Integer

        'Find Dim1 and Dim2
        Dim1 = TB_Pos.GetUpperBound(1)
        Dim2 = TB_Pos.GetUpperBound(2)
        ' A size mismatch between arrays is only reported; resizing still goes ahead.
        If Not (Dim1 = TB_UnitID.GetUpperBound(1)) Or Not (Dim1 = TB_UnitID.GetUpperBound(1)) Or Not (Dim1 = TB_NumTPIinGroups.GetUpperBound(1)) Then
            MsgBox("Error in ReDimPreserveTB. Uneven Array in demention 1")
        End If
        If Not (Dim2 = TB_UnitID.GetUpperBound(2)) Or Not (Dim2 = TB_UnitID.GetUpperBound(2)) Then
            MsgBox("Error in ReDimPreserveTB. Uneven Array in demention 2")
        End If

        'We must find out if we have to ReDim an array
        If xTBGroup <= Dim1 And xNumTPI <= Dim2 Then
            Exit Sub    'No ReDim need. Exit now
        End If

        Dim NewDim1, NewDim2 As Integer
        ' Each dimension only grows: bounds of 3 groups by 8 entries with a request for group 5
        ' and 6 entries become 5 by 8.
        If xTBGroup <= Dim1 Then NewDim1 = Dim1 Else NewDim1 = xTBGroup
        If xNumTPI <= Dim2 Then NewDim2 = Dim2 Else NewDim2 = xNumTPI

        Dim TempTBNumTPIinGroups(,) As Integer
        Dim TempTBGroupDescription(,) As String
        Dim TempTBStartLowestFinal(,) As String
        Dim TempTBProcessed(,) As Boolean
        Dim TempTBPos(,,) As String
        Dim TempTBUnitID(,,) As String
        ReDim TempTBNumTPIinGroups(2, NewDim1)
        ReDim TempTBGroupDescription(2, NewDim1)
        ReDim TempTBStartLowestFinal(2, NewDim1)
        ReDim TempTBProcessed(2, NewDim1)
        ReDim TempTBPos(2, NewDim1, NewDim2)
        ReDim TempTBUnitID(2, NewDim1, NewDim2)

        Dim x, y, z As Integer
        ' Copying starts at index 1, so index 0 of every dimension is not carried over.
        For y = 1 To 2
            For x = 1 To Dim1
                TempTBNumTPIinGroups(y, x) = TB_NumTPIinGroups(y, x)
                TempTBGroupDescription(y, x) = TB_GroupDescription(y, x)
                TempTBStartLowestFinal(y, x) = TB_StartLowestFinal(y, x)
                TempTBProcessed(y, x) = TB_Processed(y, x)
                For z = 1 To Dim2
                    TempTBPos(y, x, z) = TB_Pos(y, x, z)
                    TempTBUnitID(y, x, z) = TB_UnitID(y, x, z)
                Next
            Next
        Next

        ' ReDim without Preserve clears these arrays, which is why the temporary copies are made
        ' first and copied back next.
        ReDim TB_NumTPIinGroups(2, NewDim1)
        ReDim TB_GroupDescription(2, NewDim1)
        ReDim TB_StartLowestFinal(2, NewDim1)
        ReDim TB_Processed(2, NewDim1)
        ReDim TB_Pos(2, NewDim1, NewDim2)
        ReDim TB_UnitID(2, NewDim1, NewDim2)

        For y = 1 To 2
            For x = 1 To Dim1
                TB_NumTPIinGroups(y, x) = TempTBNumTPIinGroups(y, x)
                TB_GroupDescription(y, x) = TempTBGroupDescription(y, x)
                TB_StartLowestFinal(y, x) = TempTBStartLowestFinal(y, x)
                TB_Processed(y, x) = TempTBProcessed(y, x)
                For z = 1 To Dim2
                    TB_Pos(y, x, z) = TempTBPos(y, x, z)
                    TB_UnitID(y, x, z) = TempTBUnitID(y, x, z)
                Next
            Next
        Next
    End Sub

    Private Sub ReDimPreserveTBCtrlArrays(ByVal Dim1 As Integer, ByVal Dim2 As Integer)

    End Sub

    ''' <summary>
    ''' Builds a label such as "A final - B final" from the start and end heats. StartHeat 1 and
    ''' EndHeat 2 with TBtype 2 give "A final - B final". With TBtype 1 and lower finals the start
    ''' part becomes "SemiFinal", and heats above 20 get the placeholders "xx final" and "yy final".
    ''' </summary>
    Private Function BuildTBGTitle(TBtype As Integer, StartHeat As Integer, EndHeat As Integer) As String
        Dim Title As String

        ' Equal or reversed heats are only reported, and the title is still built.
        If StartHeat = EndHeat Then
            MsgBox("Internal Error in BuildTBGTitle")
        End If

        If StartHeat >= EndHeat Then
            MsgBox("Internal Error in BuildTBGTitle")
        End If

        ' Each start check sets Title and each end check appends to it. Because StartHeat is
        ' expected to be below EndHeat, the start part is set before the end part is added.
        If StartHeat = 1 Then
            Title = "A final"
            If TBtype = 1 AndAlso Comp.LowerFinals Then
                Title = "SemiFinal"
            End If
        End If
        If EndHeat = 1 Then
            Title = Title & " - A final"
        End If

        If StartHeat = 2 Then
            Title = "B final"
            If TBtype = 1 AndAlso Comp.LowerFinals Then
                Title = "SemiFinal"
            End If
        End If
        If EndHeat = 2 Then
            Title = Title & " - B final"
        End If

        If StartHeat = 3 Then
            Title = "C final"
        End If
        If EndHeat = 3 Then
            Title = Title & " - C final"
        End If

        If StartHeat = 4 Then
            Title = "D final"
        End If
        If EndHeat = 4 Then
            Title = Title & " - D final"
        End If

        If StartHeat = 5 Then
            Title = "E final"
        End If
        If EndHeat = 5 Then
            Title = Title & " - E final"
        End If

        If StartHeat = 6 Then
            Title = "F final"
        End If
        If EndHeat = 6 Then
            Title = Title & " - F final"
        End If

        If StartHeat = 7 Then
            Title = "G final"
        End If
        If EndHeat = 7 Then
            Title = Title & " - G final"
        End If

        If StartHeat = 8 Then
            Title = "H final"
        End If
        If EndHeat = 8 Then
            Title = Title & " - H final"
        End If

        If StartHeat = 9 Then
            Title = "I final"
        End If
        If EndHeat = 9 Then
            Title = Title & " - I final"
        End If

        If StartHeat = 10 Then
            Title = "J final"
        End If
        If EndHeat = 10 Then
            Title = Title & " - J final"
        End If

        If StartHeat = 11 Then
            Title = "K final"
        End If
        If EndHeat = 11 Then
            Title = Title & " - K final"
        End If

        If StartHeat = 12 Then
            Title = "L final"
        End If
        If EndHeat = 12 Then
            Title = Title & " - L final"
        End If

        If StartHeat = 13 Then
            Title = "M final"
        End If
        If EndHeat = 13 Then
            Title = Title & " - M final"
        End If

        If StartHeat = 14 Then
            Title = "N final"
        End If
        If EndHeat = 14 Then
            Title = Title & " - N final"
        End If

        If StartHeat = 15 Then
            Title = "O final"
        End If
        If EndHeat = 15 Then
            Title = Title & " - O final"
        End If

        If StartHeat = 16 Then
            Title = "P final"
        End If
        If EndHeat = 16 Then
            Title = Title & " - P final"
        End If

        If StartHeat = 17 Then
            Title = "Q final"
        End If
        If EndHeat = 17 Then
            Title = Title & " - Q final"
        End If

        If StartHeat = 18 Then
            Title = "R final"
        End If
        If EndHeat = 18 Then
            Title = Title & " - R final"
        End If

        If StartHeat = 19 Then
            Title = "S final"
        End If
        If EndHeat = 19 Then
            Title = Title & " - S final"
        End If

        If StartHeat = 20 Then
            Title = "T final"
        End If
        If EndHeat = 20 Then
            Title = Title & " - T final"
        End If

        If StartHeat > 20 Then
            Title = "xx final"
        End If
        If EndHeat > 20 Then
            Title = Title & " - yy final"
        End If

        Return Title
    End Function

    ''' <summary>
    ''' "Closed" for true, "Open" for false; ProcessTieBreakOK2 passes True when a group is closed.
    ''' </summary>
    Private Function GetTBGStatus(TBGStatus As Boolean) As String
        Dim status As String

        If TBGStatus = True Then
            Status = "Closed"
        End If
        If TBGStatus = False Then
            Status = "Open"
        End If

        GetTBGStatus = status
    End Function

    ''' <summary>
    ''' Red for a closed group and green for an open one, matching the text from GetTBGStatus.
    ''' </summary>
    Private Function GetTBGStatusForeColor(TBGStatus As Boolean) As Color
        Dim FarveColor As Color

        If TBGStatus = True Then
            FarveColor = Color.Red
        End If
        If TBGStatus = False Then
            FarveColor = Color.Green
        End If

        GetTBGStatusForeColor = FarveColor
    End Function
End Class
