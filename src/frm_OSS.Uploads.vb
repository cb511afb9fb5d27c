' Builds plain-text, CRLF-separated reports from the competition data in Comp and sends them on
' BackgroundWorker threads so the form stays responsive. CreateWebLiveStream1 writes the whole
' competition layout and entrants, CreateWebLastHeat and CreateWebLiveStream2 write one heat's
' results sorted by position, and CreateNewStatus writes a one-character heat/break flag. Each
' DoWork handler turns its text into bytes with String2ByteArray and uploads it. The shared
' CountryCompHasBeenValidated field chooses between the FtpUpload call, which also sends the
' competition info, and the UploadLastHeat call. After the first successful upload on either path,
' later uploads take the UploadLastHeat path, because this code never sets the flag back to False.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports GemBox.Spreadsheet
Imports System.IO.MemoryStream

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts False as a Boolean default. It is set True in bgw_UploadLiveStream1_DoWork and
    ''' bgw_UploadLastRace_DoWork whenever UploadFailed is still False after the upload.
    ''' </summary>
    Dim CountryCompHasBeenValidated As Boolean
#Region "LiveStreams"
    ''' <summary>
    ''' Writes the competition layout as one value per line, in a fixed order the reader must
    ''' follow: version, type, session count, heats per session, races per heat, lines per heat,
    ''' CFtoFinals, per-heat CF flags, race names, then one entrant block per line. Nested blocks
    ''' run session by session and, inside each, heat by heat. With two sessions of 3 and 2 heats,
    ''' the two heat-count lines are followed by five race-count lines.
    ''' </summary>
    Private Function CreateWebLiveStream1() As String
        Dim OutStr As String
        Dim CompSession As Integer
        Dim CompHeat As Integer
        Dim CompLine As Integer
        Dim CompRace As Integer
        Dim N As Integer

        ' OutStr starts as Nothing. Visual Basic treats Nothing as an empty string when
        ' concatenating, so this first += produces just the version line.
        OutStr += M12.sp_thisGP_VersionReleaseFix + ControlChars.CrLf
        OutStr += Comp.Type + ControlChars.CrLf

        OutStr += CStr(TotNumSessions) + ControlChars.CrLf
        For CompSession = 1 To TotNumSessions
            OutStr += CStr(Comp.OssNumHeats(CompSession)) + ControlChars.CrLf
        Next
        For CompSession = 1 To TotNumSessions
            For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                OutStr += CStr(Comp.OsxNumRaces(CompSession, CompHeat)) + ControlChars.CrLf
            Next
        Next

        For CompSession = 1 To TotNumSessions
            For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                OutStr += CStr(Comp.OssNumLines(CompSession, CompHeat)) + ControlChars.CrLf
            Next
        Next

        OutStr += Comp.CFtoFinals.ToString + ControlChars.CrLf

        ' hasCF is looked up per session but written once per heat. A session with 3 heats
        ' therefore repeats the same True/False value three times, which keeps this block the same
        ' length as the line-count block.
        For CompSession = 1 To TotNumSessions
            For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                OutStr += Comp.hasCF(CompSession).ToString + ControlChars.CrLf
            Next
        Next

        For CompSession = 1 To TotNumSessions
            For CompHeat = 1 To Comp.OssNumHeats(CompSession)

                For CompRace = 1 To Comp.OsxNumRaces(CompSession, CompHeat)
                    OutStr += Comp.OsxRaces(CompSession, CompHeat, CompRace) + ControlChars.CrLf
                Next
            Next
        Next

        ' The size of each entrant block depends on Type, which was written as the second line.
        ' Ind writes 3 lines (unit, colour, pony 1) with no rider name. Pair writes 2 + 2×2 = 6
        ' lines. Team writes 3 + 5×2 = 13 lines, with the trainer before the riders.
        If Comp.Type = "Ind" Then
            For CompSession = 1 To TotNumSessions
                For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                    For CompLine = 1 To Comp.OssNumLines(CompSession, CompHeat)
                        OutStr += Comp.OssUnitName(CompSession, CompHeat, CompLine) + ControlChars.CrLf
                        OutStr += Comp.OssRidingColor(CompSession, CompHeat, CompLine) + ControlChars.CrLf
                        OutStr += Comp.OssPonyName(CompSession, CompHeat, CompLine, 1) + ControlChars.CrLf
                    Next
                Next
            Next
        ElseIf Comp.Type = "Pair" Then
            For CompSession = 1 To TotNumSessions
                For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                    For CompLine = 1 To Comp.OssNumLines(CompSession, CompHeat)
                        OutStr += Comp.OssUnitName(CompSession, CompHeat, CompLine) + ControlChars.CrLf
                        OutStr += Comp.OssRidingColor(CompSession, CompHeat, CompLine) + ControlChars.CrLf

                        For N = 1 To 2
                            OutStr += Comp.OssRiderName(CompSession, CompHeat, CompLine, N) + ControlChars.CrLf
                            OutStr += Comp.OssPonyName(CompSession, CompHeat, CompLine, N) + ControlChars.CrLf
                        Next
                    Next
                Next
            Next
        ElseIf Comp.Type = "Team" Then
            For CompSession = 1 To TotNumSessions
                For CompHeat = 1 To Comp.OssNumHeats(CompSession)
                    For CompLine = 1 To Comp.OssNumLines(CompSession, CompHeat)
                        OutStr += Comp.OssUnitName(CompSession, CompHeat, CompLine) + ControlChars.CrLf
                        OutStr += Comp.OssRidingColor(CompSession, CompHeat, CompLine) + ControlChars.CrLf

                        OutStr += Comp.OssTrainerName(CompSession, CompHeat, CompLine) + ControlChars.CrLf

                        For N = 1 To 5
                            OutStr += Comp.OssRiderName(CompSession, CompHeat, CompLine, N) + ControlChars.CrLf
                            OutStr += Comp.OssPonyName(CompSession, CompHeat, CompLine, N) + ControlChars.CrLf
                        Next
                    Next
                Next
            Next
        Else
            ' Any other Type shows a message box and returns the text without any entrant blocks.
            ' Because this is called from bgw_UploadLiveStream1_DoWork, the box is raised from the
            ' worker thread.
            MsgBox("Error")
        End If

        Return OutStr
    End Function

    ''' <summary>
    ''' Uploads the full layout text as ReportType "LiveStream1". e.Result is filled only when
    ''' tpAutoTest is set; otherwise it stays Nothing whatever the outcome.
    ''' </summary>
    Private Sub bgw_UploadLiveStream1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_UploadLiveStream1.DoWork
        ' The competition info is built on every run, although only the FtpUpload branch sends it.
        Dim MyCompInfo As Byte() = String2ByteArray(CreateWebCompInfo(1))
        Dim pdfFile As String
        Dim ReportType As String
        Dim UploadFailed As Boolean
        Dim StatusLog As String

        Dim NewFilebuffer As Byte() = String2ByteArray((CreateWebLiveStream1))

        pdfFile = "NoPdfFile"

        ReportType = "LiveStream1"
        UploadFailed = False
        StatusLog = ""
        ' Once validated, only the stream buffer is sent through UploadLastHeat, and the code then
        ' reads UploadFailed as the outcome. Before that, FtpUpload also receives MyCompInfo and
        ' the "NoPdfFile" marker, and its Boolean result is inverted, so True means success.
        If CountryCompHasBeenValidated Then
            UploadLastHeat(M12.GP_Country, Comp.ID, NewFilebuffer, ReportType, UploadFailed, StatusLog)
        Else
            UploadFailed = Not FtpUpload(False, 1, M12.GP_Country, Comp.ID, MyCompInfo, NewFilebuffer, pdfFile, ReportType)
        End If

        ' UploadFailed still False counts as success, on either path.
        If UploadFailed = False Then
            ' From now on, this worker and bgw_UploadLastRace both take the UploadLastHeat branch
            ' and stop sending the competition info.
            CountryCompHasBeenValidated = True

            If tpAutoTest Then
                e.Result = "LiveStream1.txt was successfully uploded...."
            End If
        Else
            If tpAutoTest Then
                e.Result = "It is currently not possible to connect to the web. LiveStream1.txt was NOT uploded!"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queues the upload of heat H in session S on bgw_UploadLastRace, passing both numbers in an
    ''' ArgumentType. It does nothing for totals-only competitions or when auto-upload mode is off.
    ''' </summary>
    Private Sub AutoUploadCurrentHeat(ByVal S As Integer, ByVal H As Integer)
        If Comp.TotalsOnly Then
            Exit Sub
        End If

        If Comp.OSSAutoUploadMode Then

            ' An empty country only produces a warning. Unlike AutoUploadDetailedResults, it does
            ' not exit, so the upload still starts with an empty country.
            If GP_Country = "" Then
                MsgBox("Area/Country is not set. Please close this competition and choose 'File - Start-up Parameters' from the main menu. Then update the Country field in the 'GamesPro Info Center' box.")
            End If

            Try
                Dim ArgData As New ArgumentType
                ArgData._S = S
                ArgData._H = H

                ' RunWorkerAsync throws InvalidOperationException while the worker is still busy.
                ' The empty Catch discards that, so a heat that finishes while the previous heat
                ' is still uploading is not sent.
                bgw_UploadLastRace.RunWorkerAsync(ArgData)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the last-heat table for one heat. The header gives the line count, a title, the
    ''' column count and the column names; the data follows column by column with lines sorted by
    ''' position. Each array's upper bound is the line count, so index 0 is unused and every loop
    ''' runs from 1. TransResultsArray is indexed (race, line).
    ''' </summary>
    Private Function CreateWebLastHeat(ByVal S As Integer, ByVal H As Integer) As String
        Dim OutStr As String
        Dim i As Integer
        Dim InOrder As Boolean
        Dim N As Integer
        Dim Tmp As String
        Dim Tmp2 As String
        Dim TransLineArray(Comp.OssNumLines(S, H)) As String
        Dim TransResultsArray(Comp.OsxNumRaces(S, H), Comp.OssNumLines(S, H)) As String
        Dim TransPPArray(Comp.OssNumLines(S, H)) As String
        Dim TransTotalArray(Comp.OssNumLines(S, H)) As String
        Dim TransCFArray(Comp.OssNumLines(S, H)) As String
        Dim TransGTArray(Comp.OssNumLines(S, H)) As String
        Dim TransPosArray(Comp.OssNumLines(S, H)) As String
        Dim NumSummaryCols As Integer

        'Transfer Comp-object array values order by Pos to local variables
        For i = 1 To Comp.OssNumLines(S, H)
            TransLineArray(i) = Comp.OssUnitName(S, H, i)
            For Race = 1 To Comp.OsxNumRaces(S, H)
                TransResultsArray(Race, i) = Comp.OssRRE(S, H, Race, i)
            Next
            ' PP, CF and GT are copied for every line here. Whether they are written is decided
            ' later by OssUsePP, hasCF and hasGT.
            TransPPArray(i) = Comp.OssPP(S, H, i)
            TransTotalArray(i) = Comp.OssTotal(S, H, i)
            TransCFArray(i) = Comp.OssCF(S, H, i)
            TransGTArray(i) = Comp.OssGT(S, H, i)
            TransPosArray(i) = Comp.OssPos(S, H, i)
        Next

        'Sort transferred values above (if necessary)
        InOrder = False
        ' Bubble sort on Pos, where InOrder True means the pass
        ' made no swap. The loop ends after a clean pass. Every Pos must convert with CInt, or the
        ' sort throws. Equal positions are never swapped, so tied lines keep their original order.
        Do While InOrder = False
            InOrder = True
            ' With Pos values 3,1,2, the first pass gives 1,3,2 and then 1,2,3, and the second
            ' pass makes no swap. With zero or one line the body never runs, so the first pass is
            ' already clean.
            For i = 1 To Comp.OssNumLines(S, H) - 1
                If CInt(TransPosArray(i)) > CInt(TransPosArray(i + 1)) Then
                    InOrder = False
                    ' All seven parallel arrays are swapped together so each row's values stay
                    ' with their line. A new column needs its own swap block here, or its values
                    ' would stay in unsorted order.
                    Tmp = TransLineArray(i)
                    Tmp2 = TransLineArray(i + 1)
                    TransLineArray(i) = Tmp2
                    TransLineArray(i + 1) = Tmp
                    For N = 1 To Comp.OsxNumRaces(S, H)
                        Tmp = TransResultsArray(N, i)
                        Tmp2 = TransResultsArray(N, i + 1)
                        TransResultsArray(N, i) = Tmp2
                        TransResultsArray(N, i + 1) = Tmp
                    Next
                    Tmp = TransPPArray(i)
                    Tmp2 = TransPPArray(i + 1)
                    TransPPArray(i) = Tmp2
                    TransPPArray(i + 1) = Tmp
                    Tmp = TransTotalArray(i)
                    Tmp2 = TransTotalArray(i + 1)
                    TransTotalArray(i) = Tmp2
                    TransTotalArray(i + 1) = Tmp
                    Tmp = TransCFArray(i)
                    Tmp2 = TransCFArray(i + 1)
                    TransCFArray(i) = Tmp2
                    TransCFArray(i + 1) = Tmp
                    Tmp = TransGTArray(i)
                    Tmp2 = TransGTArray(i + 1)
                    TransGTArray(i) = Tmp2
                    TransGTArray(i + 1) = Tmp
                    Tmp = TransPosArray(i)
                    Tmp2 = TransPosArray(i + 1)
                    TransPosArray(i) = Tmp2
                    TransPosArray(i + 1) = Tmp
                End If
            Next
        Loop

        ' Chooses the title line. Session 2, heat 3 gives "Session 2, Heat 3", and the first
        ' session is always titled "Session 1". Semi-finals give "Semi-final H". Finals use
        ' FinalLetter(H), and with double finals isFirstDblFinal picks "Final 1" or "Final 2".
        If Comp.isSession(S) Then
            If Comp.isFirstSession(S) Then
                Tmp = "Session 1, Heat " & CStr(H)
            Else
                Tmp = "Session " & CStr(S) & ", Heat " & CStr(H)
            End If
        ElseIf Comp.isSemiFinal(S) Then
            Tmp = "Semi-final " & CStr(H)
        ElseIf Not Comp.hasDoubleFinal Then
            Tmp = FinalLetter(H) & " " & "Final"
        Else
            If Comp.isFirstDblFinal(S) Then
                Tmp = FinalLetter(H) & " " & "Final 1"
            Else
                Tmp = FinalLetter(H) & " " & "Final 2"
            End If
        End If

        ' The two columns always present are Totals and Pos. Penalty Points, Carried Forward and
        ' Grand Totals each add one when enabled.
        NumSummaryCols = 2
        If Comp.OssUsePP(S, H) Then NumSummaryCols += 1
        If Comp.hasCF(S) Then NumSummaryCols += 1
        If Comp.hasGT(S) Then NumSummaryCols += 1

        OutStr += "452" & ControlChars.CrLf
        OutStr += CStr(Comp.OssNumLines(S, H)) & ControlChars.CrLf
        OutStr += Tmp & ControlChars.CrLf
        ' One name column plus races plus summary columns. For example, 4 races with PP and GT on
        ' and CF off give 2 + 2 = 4 summary columns, so 1 + 4 + 4 = 9.
        OutStr += CStr(1 + Comp.OsxNumRaces(S, H) + NumSummaryCols) & ControlChars.CrLf
        OutStr += "" & ControlChars.CrLf 'Place in Enabled slot instead of an X

        ' The header names below must stay in the same order as the data blocks that follow:
        ' races, optional PP, Totals, optional CF, optional GT, Pos.
        For Race = 1 To Comp.OsxNumRaces(S, H)
            OutStr += Comp.OsxRaces(S, H, Race) & ControlChars.CrLf
        Next

        If Comp.OssUsePP(S, H) Then OutStr += "Penalty Points" & ControlChars.CrLf
        OutStr += "Totals" & ControlChars.CrLf
        If Comp.hasCF(S) Then OutStr += "Carried Forward" & ControlChars.CrLf
        If Comp.hasGT(S) Then OutStr += "Grand Totals" & ControlChars.CrLf
        OutStr += "Pos." & ControlChars.CrLf

        ' From here the data is written column by column. Each block is exactly OssNumLines values
        ' long, in sorted order, first the names, then each race, then the summary columns.
        For i = 1 To Comp.OssNumLines(S, H)
            OutStr += TransLineArray(i) & ControlChars.CrLf
        Next

        For Race = 1 To Comp.OsxNumRaces(S, H)
            For i = 1 To Comp.OssNumLines(S, H)
                OutStr += TransResultsArray(Race, i) & ControlChars.CrLf
            Next
        Next

        If Comp.OssUsePP(S, H) Then
            For i = 1 To Comp.OssNumLines(S, H)
                OutStr += TransPPArray(i) & ControlChars.CrLf
            Next
        End If

        For i = 1 To Comp.OssNumLines(S, H)
            OutStr += TransTotalArray(i) & ControlChars.CrLf
        Next

        If Comp.hasCF(S) Then
            For i = 1 To Comp.OssNumLines(S, H)
                OutStr += TransCFArray(i) & ControlChars.CrLf
            Next
        End If

        If Comp.hasGT(S) Then
            For i = 1 To Comp.OssNumLines(S, H)
                OutStr += TransGTArray(i) & ControlChars.CrLf
            Next
        End If

        For i = 1 To Comp.OssNumLines(S, H)
            OutStr += TransPosArray(i) & ControlChars.CrLf
        Next

        Return OutStr
    End Function

    ''' <summary>
    ''' Repeats the copy and sort of CreateWebLastHeat, but copies and swaps the optional columns
    ''' only when they are enabled. Part 1 holds the version, session, heat, race and line counts,
    ''' the three column flags and one OssRS value per race. Part 2 holds the race names and the
    ''' column-by-column data, with no summary column headings. The "Part 3" marker ends the text.
    ''' </summary>
    Private Function CreateWebLiveStream2(ByVal cS As Integer, ByVal cH As Integer) As String
        Dim OutStr As String

        Dim i As Integer
        Dim InOrder As Boolean
        Dim N As Integer
        Dim Tmp As String
        Dim Tmp2 As String
        Dim TransLineArray(Comp.OssNumLines(cS, cH)) As String
        Dim TransResultsArray(Comp.OsxNumRaces(cS, cH), Comp.OssNumLines(cS, cH)) As String
        Dim TransPPArray(Comp.OssNumLines(cS, cH)) As String
        Dim TransTotalArray(Comp.OssNumLines(cS, cH)) As String
        Dim TransCFArray(Comp.OssNumLines(cS, cH)) As String
        Dim TransGTArray(Comp.OssNumLines(cS, cH)) As String
        Dim TransPosArray(Comp.OssNumLines(cS, cH)) As String

        'Transfer Comp-object array values order by Pos to local variables
        For i = 1 To Comp.OssNumLines(cS, cH)
            TransLineArray(i) = Comp.OssUnitName(cS, cH, i)
            For Race = 1 To Comp.OsxNumRaces(cS, cH)
                TransResultsArray(Race, i) = Comp.OssRRE(cS, cH, Race, i)
            Next
            ' Disabled columns stay Nothing. The swap guards below test the same conditions, so
            ' keep them in step if these change.
            If Comp.OssUsePP(cS, cH) Then TransPPArray(i) = Comp.OssPP(cS, cH, i)
            TransTotalArray(i) = Comp.OssTotal(cS, cH, i)
            If Comp.hasCF(cS) Then TransCFArray(i) = Comp.OssCF(cS, cH, i)
            If Comp.hasGT(cS) Then TransGTArray(i) = Comp.OssGT(cS, cH, i)
            TransPosArray(i) = Comp.OssPos(cS, cH, i)
        Next

        'Sort transferred values above (if necessary)
        InOrder = False
        Do While InOrder = False
            InOrder = True
            For i = 1 To Comp.OssNumLines(cS, cH) - 1
                If CInt(TransPosArray(i)) > CInt(TransPosArray(i + 1)) Then
                    InOrder = False
                    Tmp = TransLineArray(i)
                    Tmp2 = TransLineArray(i + 1)
                    TransLineArray(i) = Tmp2
                    TransLineArray(i + 1) = Tmp
                    For N = 1 To Comp.OsxNumRaces(cS, cH)
                        Tmp = TransResultsArray(N, i)
                        Tmp2 = TransResultsArray(N, i + 1)
                        TransResultsArray(N, i) = Tmp2
                        TransResultsArray(N, i + 1) = Tmp
                    Next
                    If Comp.OssUsePP(cS, cH) Then
                        Tmp = TransPPArray(i)
                        Tmp2 = TransPPArray(i + 1)
                        TransPPArray(i) = Tmp2
                        TransPPArray(i + 1) = Tmp
                    End If
                    Tmp = TransTotalArray(i)
                    Tmp2 = TransTotalArray(i + 1)
                    TransTotalArray(i) = Tmp2
                    TransTotalArray(i + 1) = Tmp
                    If Comp.hasCF(cS) Then
                        Tmp = TransCFArray(i)
                        Tmp2 = TransCFArray(i + 1)
                        TransCFArray(i) = Tmp2
                        TransCFArray(i + 1) = Tmp
                    End If
                    If Comp.hasGT(cS) Then
                        Tmp = TransGTArray(i)
                        Tmp2 = TransGTArray(i + 1)
                        TransGTArray(i) = Tmp2
                        TransGTArray(i + 1) = Tmp
                    End If
                    Tmp = TransPosArray(i)
                    Tmp2 = TransPosArray(i + 1)
                    TransPosArray(i) = Tmp2
                    TransPosArray(i + 1) = Tmp
                End If
            Next
        Loop

        OutStr += M12.sp_thisGP_VersionReleaseFix + ControlChars.CrLf
        OutStr += "Part 1 **********" + ControlChars.CrLf

        ' The Integer values are turned into text by the & operator, giving for example "2" on its
        ' own line.
        OutStr += cS & ControlChars.CrLf
        OutStr += cH & ControlChars.CrLf
        OutStr += Comp.OsxNumRaces(cS, cH) & ControlChars.CrLf
        OutStr += Comp.OssNumLines(cS, cH) & ControlChars.CrLf
        ' These three flags are written as "True" or "False". They tell the reader which optional
        ' blocks appear in Part 2, so their order must match the blocks written there.
        OutStr += Comp.OssUsePP(cS, cH) & ControlChars.CrLf
        OutStr += Comp.hasCF(cS) & ControlChars.CrLf
        OutStr += Comp.hasGT(cS) & ControlChars.CrLf
        For Race = 1 To Comp.OsxNumRaces(cS, cH)
            OutStr += Comp.OssRS(cS, cH, Race).ToString + ControlChars.CrLf
        Next
        OutStr += "Part 2 **********" + ControlChars.CrLf

        For Race = 1 To Comp.OsxNumRaces(cS, cH)
            OutStr += Comp.OsxRaces(cS, cH, Race) & ControlChars.CrLf
        Next

        For i = 1 To Comp.OssNumLines(cS, cH)
            OutStr += TransLineArray(i) & ControlChars.CrLf
        Next

        For Race = 1 To Comp.OsxNumRaces(cS, cH)
            For i = 1 To Comp.OssNumLines(cS, cH)
                OutStr += TransResultsArray(Race, i) & ControlChars.CrLf
            Next
        Next

        If Comp.OssUsePP(cS, cH) Then
            For i = 1 To Comp.OssNumLines(cS, cH)
                OutStr += TransPPArray(i) & ControlChars.CrLf
            Next
        End If

        For i = 1 To Comp.OssNumLines(cS, cH)
            OutStr += TransTotalArray(i) & ControlChars.CrLf
        Next

        If Comp.hasCF(cS) Then
            For i = 1 To Comp.OssNumLines(cS, cH)
                OutStr += TransCFArray(i) & ControlChars.CrLf
            Next
        End If

        If Comp.hasGT(cS) Then
            For i = 1 To Comp.OssNumLines(cS, cH)
                OutStr += TransGTArray(i) & ControlChars.CrLf
            Next
        End If

        For i = 1 To Comp.OssNumLines(cS, cH)
            OutStr += TransPosArray(i) & ControlChars.CrLf
        Next

        OutStr += "Part 3 **********" + ControlChars.CrLf
        Return OutStr
    End Function

    ''' <summary>
    ''' Runs two uploads in sequence for the heat passed in: the LastHeat table through whichever
    ''' branch the validation flag selects, and then LiveStream2. Only a failure of the first upload
    ''' sets e.Result.
    ''' </summary>
    Private Sub bgw_UploadLastRace_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_UploadLastRace.DoWork 'WorkThread
        Dim CastArgData As ArgumentType
        ' DirectCast throws unless the argument is an ArgumentType, which is what
        ' AutoUploadCurrentHeat passes.
        CastArgData = DirectCast(e.Argument, ArgumentType)

        Dim MyCompInfo As Byte() = String2ByteArray(CreateWebCompInfo(1))
        Dim NewFilebuffer As Byte() = String2ByteArray((CreateWebLastHeat(CastArgData._S, CastArgData._H)))
        Dim pdfFile As String = "NoPdfFile"
        Dim ReportType As String = "LastHeat"
        Dim UploadFailed As Boolean = False
        Dim StatusLog As String = ""

        ' The branch works as in bgw_UploadLiveStream1_DoWork, so a success on either worker
        ' switches both of them to UploadLastHeat.
        If CountryCompHasBeenValidated Then
            UploadLastHeat(M12.GP_Country, Comp.ID, NewFilebuffer, ReportType, UploadFailed, StatusLog)
        Else
            UploadFailed = Not FtpUpload(False, 1, M12.GP_Country, Comp.ID, MyCompInfo, NewFilebuffer, pdfFile, ReportType)
        End If

        If UploadFailed = False Then
            CountryCompHasBeenValidated = True
        Else
            e.Result = "It is currently not possible to connect to the web. Results for the last race was NOT uploded!"
        End If

        ' UploadFailed and StatusLog are reset so the second upload's outcome is not confused with the
        ' first one's. LiveStream2 always goes through UploadLastHeat, and its outcome does not
        ' affect e.Result.
        NewFilebuffer = String2ByteArray((CreateWebLiveStream2(CastArgData._S, CastArgData._H)))
        pdfFile = "NoPdfFile"
        ReportType = "LiveStream2"
        UploadFailed = False
        StatusLog = ""
        ' This upload uses UploadLastHeat even when the first upload went through FtpUpload.
        UploadLastHeat(GP_Country, Comp.ID, NewFilebuffer, ReportType, UploadFailed, StatusLog)

        If UploadFailed = False Then
            'NOP
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends. It reads nothing, so the failure message placed in
    ''' e.Result is never shown.
    ''' </summary>
    Private Sub bgw_UploadLastRace_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_UploadLastRace.RunWorkerCompleted 'UITHread

        'NOP

    End Sub

#End Region

#Region "Widescreen"
    ''' <summary>
    ''' Queues a heat-or-break status upload on bgw_UpdateWideScreen, passing the flag in a
    ''' WSArguments.
    ''' </summary>
    Private Sub AutoUpdateWideScreen(ByVal HeatInProgress As Boolean)
        ' The wide screen is fed with the live stream, so only while live-stream assist is on.
        If Comp.AssistLiveStream = False Then Exit Sub
        Try
            ' Only InvalidOperationException is caught here. Any other exception from starting the
            ' worker reaches the caller.
            bgw_UpdateWideScreen.RunWorkerAsync(New WSArguments With {.HeatInProgress = HeatInProgress})
        Catch ex As InvalidOperationException
            ' Still busy with the previous status: as UploadLiveStream1, this one is dropped.
        End Try
    End Sub

    ''' <summary>
    ''' The whole status upload is this single character, "1" or "0".
    ''' </summary>
    Private Function CreateNewStatus(ByVal HeatInProgress As Boolean) As String
        Dim OutStr As String
        If HeatInProgress = True Then
            OutStr = "1" 'We are running a heat (or still displaying results from last heat or diplaying startlist)
        Else
            OutStr = "0" 'We are running a break (or displaying Ad's or sponsors or watching a short film) 
        End If
        Return OutStr
    End Function

    ''' <summary>
    ''' Sends the status through UpdateWideScreen as ReportType "WideScreen" and reads UploadFailed
    ''' afterwards. e.Result is set on both outcomes.
    ''' </summary>
    Private Sub bgw_UpdateWideScreen_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_UpdateWideScreen.DoWork
        Dim CastArgData As WSArguments

        CastArgData = DirectCast(e.Argument, WSArguments)


        Dim StatusBuffer As Byte() = String2ByteArray(CreateNewStatus(CastArgData.HeatInProgress))
        Dim ReportType As String = "WideScreen"
        Dim UploadFailed As Boolean = False
        Dim StatusLog As String = ""
        UpdateWideScreen(GP_Country, Comp.ID, StatusBuffer, ReportType, UploadFailed, StatusLog)

        If UploadFailed = False Then
            e.Result = "WideScreen successfully updated with new status...."
        Else
            e.Result = "It is currently not possible to connect to the web. WideScreen was not updated with the latest status!"
        End If
    End Sub

    Private Sub bgw_UpdateWideScreen_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_UpdateWideScreen.RunWorkerCompleted
        ' Because DoWork always sets e.Result, every status update shows a message box, whether it
        ' succeeded or failed. RunWorkerCompleted is raised on the thread that started the worker,
        ' so when that is the UI thread the box appears there.
        MsgBox(e.Result, MsgBoxStyle.Information, "Wide Screen update status...")
    End Sub

    Private Sub btn_TestUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_TestUpload.Click
        ' Sends the detailed results for the session and heat currently on display, using the same
        ' path as the automatic upload.
        AutoUploadDetailedResults(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
    End Sub
#End Region

    ''' <summary>
    ''' Starts bgw_UpdateDetailedResults with the session and heat packed in a DetailedResultsArgs.
    ''' Unlike AutoUploadCurrentHeat, it ignores TotalsOnly and the auto-upload mode, and it returns
    ''' before starting anything when the country is empty.
    ''' </summary>
    Private Sub AutoUploadDetailedResults(ByVal thisS As Integer, ByVal thisH As Integer)
        If GP_Country = "" Then
            MsgBox("Area/Country is not set. Please close this competition and choose 'File - Start-up Parameters' from the main menu. Then update the Country field in the 'GamesPro Info Center' box.")
            Exit Sub
        End If
        Try
            Dim ArgData As New DetailedResultsArgs
            ArgData.ThisSession = thisS
            ArgData.ThisHeat = thisH

            bgw_UpdateDetailedResults.RunWorkerAsync(ArgData)
        Catch ex As Exception
            ' A busy worker throws InvalidOperationException from RunWorkerAsync. Here that
            ' message is shown to the user rather than discarded.
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
