' Builds a plain-text detailed results record for the whole competition and uploads it from a
' background worker. CreateDetailedResults reads heat counts, race names, unit names and per-line
' values from Comp and writes one value per CRLF-terminated line in three parts: structural
' counts, per-heat data blocks, and a fixed tie-break note. Heats up to the current one are
' re-sorted by finishing position before output, and final columns always list their heats from
' last to first. The DoWork handler builds this text for the session and heat in its argument and
' sends it either through UpdateDetailedResults or through FtpUpload, depending on
' CountryCompHasBeenValidated.
Imports GemBox.Spreadsheet
Imports Microsoft.Office.Interop

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the full export text for current column thisS and current heat thisH; both only
    ''' decide which heats get sorted by position, and they are echoed in the Part 1 header.
    ''' </summary>
    Private Function CreateDetailedResults(thisS As Integer, thisH As Integer) As String
        Dim erg As String = ""

        ' number_of_heats belongs to the current column thisS and is reused at the mirror step in
        ' the finals loop further down.
        Dim number_of_heats As Integer = Comp.OssNumHeats(thisS)
        ' Sessions and semi-finals keep thisH as given, while finals mirror it to match their
        ' reversed heat order, e.g. with 3 heats thisH 1 becomes 3 - 1 + 1 = 3.
        If Comp.isSession(thisS) Or Comp.isSemiFinal(thisS) Then
            thisH = thisH
        Else
            thisH = number_of_heats - thisH + 1
        End If

        Dim no_line_breaks As Boolean
        Dim r, h, max_cols, max_h As Integer
        Dim OssNames() As String
        Dim c, l As Integer
        Dim temp As String
        Dim OssRRE(,) As String
        Dim OssPP() As String
        Dim OssTotal() As String
        Dim OssCF() As String
        Dim OssGT() As String
        Dim OssPos() As String
        Dim NumSummaryCols(,) As Integer
        Dim nol As Integer

        'create matrix with max values
        max_cols = Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
        ' max_h is the largest heat count over all columns, so one rectangular array can hold
        ' every column's heats.
        max_h = 0
        For c = 1 To max_cols
            If max_h < Comp.OssNumHeats(c) Then
                max_h = Comp.OssNumHeats(c)
            End If
        Next
        ' Index 0 in both dimensions stays unused because every loop below starts at 1.
        ReDim NumSummaryCols(max_cols, max_h)
        For c = 1 To max_cols
            For h = 1 To Comp.OssNumHeats(c)
                ' Every heat has at least the Totals and Pos. columns, plus one for each of
                ' penalty points, carried forward and grand totals, e.g. PP and GT without CF
                ' gives 4; these are the same conditions that write the headings in Part 2.
                NumSummaryCols(c, h) = 2
                If Comp.OssUsePP(c, h) Then
                    NumSummaryCols(c, h) = NumSummaryCols(c, h) + 1
                End If
                If Comp.hasCF(c) Then
                    NumSummaryCols(c, h) = NumSummaryCols(c, h) + 1
                End If
                If Comp.hasGT(c) Then
                    NumSummaryCols(c, h) = NumSummaryCols(c, h) + 1
                End If
            Next
        Next

        '********************************************************************************************
        '******************************* S T A R T ******************************************************
        '********************************************************************************************
        'version
        erg = erg & sp_thisGP_VersionReleaseFix & vbCrLf

        erg = erg & "Part 1 **********" & vbCrLf
        'header
        erg = erg & thisS & thisH & vbCrLf
        erg = erg & Comp.NumSessions & vbCrLf
        erg = erg & Comp.NumSemiFinals & vbCrLf
        erg = erg & Comp.NumFinals & vbCrLf
        ' Heat counts are written for columns 1 to max_cols, so Part 1 assumes columns are
        ' numbered sessions first, then semi-finals, then finals.
        For c = 1 To max_cols
            erg = erg & Comp.OssNumHeats(c) & vbCrLf
        Next
        'results entry
        For c = 1 To Comp.LastSession
            For h = 1 To Comp.OssNumHeats(c)
                erg = erg & Comp.OsxNumRaces(c, h) & vbCrLf
            Next
        Next
        For c = Comp.FirstSemiFinal To Comp.LastSemiFinal
            For h = 1 To Comp.OssNumHeats(c)
                erg = erg & Comp.OsxNumRaces(c, h) & vbCrLf
            Next
        Next
        For c = Comp.FirstFinal To Comp.LastFinal
            ' Final heats are written from the last heat to the first here and in every later
            ' finals loop, so all per-heat lists keep one consistent order.
            For h = Comp.OssNumHeats(c) To 1 Step -1
                erg = erg & Comp.OsxNumRaces(c, h) & vbCrLf
            Next
        Next
        ' Summary column counts in the same session, semi-final, then reversed-final order as the
        ' race counts.
        For c = 1 To Comp.NumSessions + Comp.NumSemiFinals
            For h = 1 To Comp.OssNumHeats(c)
                erg = erg & NumSummaryCols(c, h) & vbCrLf
            Next
        Next
        For c = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For h = Comp.OssNumHeats(c) To 1 Step -1
                erg = erg & NumSummaryCols(c, h) & vbCrLf
            Next
        Next
        ' Line counts per heat, which tell a reader how many values follow in each Part 2 column.
        For c = 1 To Comp.NumSessions + Comp.NumSemiFinals
            For h = 1 To Comp.OssNumHeats(c)
                erg = erg & Comp.OssNumLines(c, h) & vbCrLf
            Next
        Next
        For c = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For h = Comp.OssNumHeats(c) To 1 Step -1
                erg = erg & Comp.OssNumLines(c, h) & vbCrLf
            Next
        Next

        '********************************************************************************************
        '******************************* S T A R T ******************************************************
        '********************************************************************************************
        'PART 2
        erg = erg & "Part 2 **********" & vbCrLf
        ' Part 2 writes one block per session and semi-final heat: session and heat descriptions,
        ' race names, column headings, then each column's values with one line per unit.
        For c = 1 To Comp.NumSessions + Comp.NumSemiFinals
            For h = 1 To Comp.OssNumHeats(c)

                erg = erg & Comp.SessionDesc(c) & vbCrLf
                erg = erg & Comp.HeatDesc(c, h, Comp.OssNumHeats(c)) & vbCrLf
                For r = 1 To Comp.OsxNumRaces(c, h)
                    erg = erg & Comp.OsxRaces(c, h, r) & vbCrLf
                Next
                If Comp.OssUsePP(c, h) Then
                    erg = erg & "Penalty Points" & vbCrLf
                End If
                erg = erg & "Totals" & vbCrLf
                If Comp.hasCF(c) Then erg = erg & "Carried Forward" & vbCrLf
                If Comp.hasGT(c) Then erg = erg & "Grand Totals" & vbCrLf
                erg = erg & "Pos." & vbCrLf

                ' The local arrays are resized per heat so each can be sorted by position without
                ' touching the data held in Comp.
                ReDim OssNames(Comp.OssNumLines(c, h))
                ReDim OssRRE(Comp.OsxNumRaces(c, h), Comp.OssNumLines(c, h))
                ReDim OssPP(Comp.OssNumLines(c, h))
                ReDim OssTotal(Comp.OssNumLines(c, h))
                ReDim OssCF(Comp.OssNumLines(c, h))
                ReDim OssGT(Comp.OssNumLines(c, h))
                ReDim OssPos(Comp.OssNumLines(c, h))

                For l = 1 To Comp.OssNumLines(c, h)
                    OssNames(l) = Comp.OssUnitName(c, h, l)
                    For r = 1 To Comp.OsxNumRaces(c, h)
                        OssRRE(r, l) = Comp.OssRRE(c, h, r, l)
                    Next
                    OssPP(l) = Comp.OssPP(c, h, l)
                    OssTotal(l) = Comp.OssTotal(c, h, l)
                    OssCF(l) = Comp.OssCF(c, h, l)
                    OssGT(l) = Comp.OssGT(c, h, l)
                    OssPos(l) = Comp.OssPos(c, h, l)
                Next
                ' Only heats already reached are sorted: every heat of earlier columns and heats
                ' up to thisH in the current column; later heats keep the order Comp gives them.
                If c < thisS Or (c = thisS And h <= thisH) Then
                    no_line_breaks = False
                    ' Bubble sort on position: each pass swaps adjacent rows whose position
                    ' numbers are out of order, and the loop ends after a pass with no swap; e.g.
                    ' positions 3,1,2 become 1,3,2 then 1,2,3 in pass one, and pass two finds no
                    ' swap and stops.
                    Do While no_line_breaks = False
                        no_line_breaks = True
                        ' With zero or one line this loop body never runs, so the first pass ends
                        ' the sort.
                        For l = 1 To Comp.OssNumLines(c, h) - 1
                            If GPC_StrToInt(OssPos(l)) > GPC_StrToInt(OssPos(l + 1)) Then
                                no_line_breaks = False
                                ' Every parallel array is swapped together so a unit's name, race
                                ' results, totals and position stay on the same row.
                                temp = OssNames(l)
                                OssNames(l) = OssNames(l + 1)
                                OssNames(l + 1) = temp
                                For r = 1 To Comp.OsxNumRaces(c, h)
                                    temp = OssRRE(r, l)
                                    OssRRE(r, l) = OssRRE(r, l + 1)
                                    OssRRE(r, l + 1) = temp
                                Next
                                temp = OssPP(l)
                                OssPP(l) = OssPP(l + 1)
                                OssPP(l + 1) = temp
                                temp = OssTotal(l)
                                OssTotal(l) = OssTotal(l + 1)
                                OssTotal(l + 1) = temp
                                temp = OssCF(l)
                                OssCF(l) = OssCF(l + 1)
                                OssCF(l + 1) = temp
                                temp = OssGT(l)
                                OssGT(l) = OssGT(l + 1)
                                OssGT(l + 1) = temp
                                temp = OssPos(l)
                                OssPos(l) = OssPos(l + 1)
                                OssPos(l + 1) = temp
                            End If
                        Next
                    Loop
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssNames(l) & vbCrLf
                Next
                ' Race results are written race by race, each race listing the value of every line
                ' in the same sorted order as the names.
                For r = 1 To Comp.OsxNumRaces(c, h)
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssRRE(r, l) & vbCrLf
                    Next
                Next
                ' Optional columns are written only under the same conditions as their headings,
                ' so headings and value lists stay matched.
                If Comp.OssUsePP(c, h) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssPP(l) & vbCrLf
                    Next
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssTotal(l) & vbCrLf
                Next
                If Comp.hasCF(c) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssCF(l) & vbCrLf
                    Next
                End If
                If Comp.hasGT(c) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssGT(l) & vbCrLf
                    Next
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssPos(l) & vbCrLf
                Next

            Next
        Next
        ' Final columns use the same block layout as above, but their heats are walked from last
        ' to first.
        For c = Comp.NumSessions + Comp.NumSemiFinals + 1 To Comp.NumSessions + Comp.NumSemiFinals + Comp.NumFinals
            For h = Comp.OssNumHeats(c) To 1 Step -1

                erg = erg & Comp.SessionDesc(c) & vbCrLf
                erg = erg & Comp.HeatDesc(c, h, Comp.OssNumHeats(c)) & vbCrLf
                For r = 1 To Comp.OsxNumRaces(c, h)
                    erg = erg & Comp.OsxRaces(c, h, r) & vbCrLf
                Next
                If Comp.OssUsePP(c, h) Then
                    erg = erg & "Penalty Points" & vbCrLf
                End If
                erg = erg & "Totals" & vbCrLf
                If Comp.hasCF(c) Then erg = erg & "Carried Forward" & vbCrLf
                If Comp.hasGT(c) Then erg = erg & "Grand Totals" & vbCrLf
                erg = erg & "Pos." & vbCrLf

                ReDim OssNames(Comp.OssNumLines(c, h))
                ReDim OssRRE(Comp.OsxNumRaces(c, h), Comp.OssNumLines(c, h))
                ReDim OssPP(Comp.OssNumLines(c, h))
                ReDim OssTotal(Comp.OssNumLines(c, h))
                ReDim OssCF(Comp.OssNumLines(c, h))
                ReDim OssGT(Comp.OssNumLines(c, h))
                ReDim OssPos(Comp.OssNumLines(c, h))

                For l = 1 To Comp.OssNumLines(c, h)
                    OssNames(l) = Comp.OssUnitName(c, h, l)
                    For r = 1 To Comp.OsxNumRaces(c, h)
                        OssRRE(r, l) = Comp.OssRRE(c, h, r, l)
                    Next
                    OssPP(l) = Comp.OssPP(c, h, l)
                    OssTotal(l) = Comp.OssTotal(c, h, l)
                    OssCF(l) = Comp.OssCF(c, h, l)
                    OssGT(l) = Comp.OssGT(c, h, l)
                    OssPos(l) = Comp.OssPos(c, h, l)
                Next
                ' nol mirrors h the same way thisH was mirrored, e.g. with 3 heats h 3 gives nol
                ' 1; it only decides the result when c equals thisS, where number_of_heats is that
                ' column's own heat count.
                nol = number_of_heats - h + 1
                If c < thisS Or (c = thisS And nol <= thisH) Then
                    no_line_breaks = False
                    Do While no_line_breaks = False
                        no_line_breaks = True
                        For l = 1 To Comp.OssNumLines(c, h) - 1
                            If GPC_StrToInt(OssPos(l)) > GPC_StrToInt(OssPos(l + 1)) Then
                                no_line_breaks = False
                                temp = OssNames(l)
                                OssNames(l) = OssNames(l + 1)
                                OssNames(l + 1) = temp
                                For r = 1 To Comp.OsxNumRaces(c, h)
                                    temp = OssRRE(r, l)
                                    OssRRE(r, l) = OssRRE(r, l + 1)
                                    OssRRE(r, l + 1) = temp
                                Next
                                temp = OssPP(l)
                                OssPP(l) = OssPP(l + 1)
                                OssPP(l + 1) = temp
                                temp = OssTotal(l)
                                OssTotal(l) = OssTotal(l + 1)
                                OssTotal(l + 1) = temp
                                temp = OssCF(l)
                                OssCF(l) = OssCF(l + 1)
                                OssCF(l + 1) = temp
                                temp = OssGT(l)
                                OssGT(l) = OssGT(l + 1)
                                OssGT(l + 1) = temp
                                temp = OssPos(l)
                                OssPos(l) = OssPos(l + 1)
                                OssPos(l + 1) = temp
                            End If
                        Next
                    Loop
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssNames(l) & vbCrLf
                Next
                For r = 1 To Comp.OsxNumRaces(c, h)
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssRRE(r, l) & vbCrLf
                    Next
                Next
                If Comp.OssUsePP(c, h) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssPP(l) & vbCrLf
                    Next
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssTotal(l) & vbCrLf
                Next
                If Comp.hasCF(c) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssCF(l) & vbCrLf
                    Next
                End If
                If Comp.hasGT(c) Then
                    For l = 1 To Comp.OssNumLines(c, h)
                        erg = erg & OssGT(l) & vbCrLf
                    Next
                End If
                For l = 1 To Comp.OssNumLines(c, h)
                    erg = erg & OssPos(l) & vbCrLf
                Next

            Next
        Next

        '********************************************************************************************
        '******************************* S T A R T ******************************************************
        '********************************************************************************************
        erg = erg & "Part 3 **********" & vbCrLf
        ' Part 3 is a fixed note and, unlike every other line, ends without a CRLF.
        erg = erg & "Tie-Break info not uploaded for this version/release"
        Return erg

    End Function

    ''' <summary>
    ''' Runs on the background worker: builds the detailed results text for the session and heat
    ''' passed in, uploads it, and leaves a message in e.Result when the upload did not go through.
    ''' </summary>
    Private Sub bgw_UpdateDetailedResults_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_UpdateDetailedResults.DoWork

        ' The argument is converted without a cast, so it must carry the session and heat to
        ' export.
        Dim args As DetailedResultsArgs = e.Argument
        Dim localPathInfo As String = ""
        Dim WebUpdateRequired As Boolean = False

        ' The competition info bytes are built on every run, though only the FtpUpload branch uses
        ' them.
        Dim FtpCompInfo() As Byte = String2ByteArray(CreateWebCompInfo(1))

        Dim pdfName, lPath As String
        pdfName = "DetailedResults"
        ' The content is plain text, not PDF; lPath is the fixed path value handed to FtpUpload.
        lPath = "NoPdfFile"

        Dim pdfFile() As Byte = String2ByteArray(CreateDetailedResults(args.ThisSession, args.ThisHeat))

        If CountryCompHasBeenValidated Then
            ' WebUpdateRequired starts as False, so after this call the outcome depends on what
            ' UpdateDetailedResults leaves in it.
            UpdateDetailedResults(GP_Country, Comp.ID, pdfFile, pdfName, WebUpdateRequired, localPathInfo)
        Else
            ' FtpUpload's result is negated, so a True return means success and leaves
            ' WebUpdateRequired False.
            WebUpdateRequired = Not FtpUpload(False, 1, GP_Country, Comp.ID, FtpCompInfo, pdfFile, lPath, pdfName)
        End If
        ' The flag is set after the first upload that succeeds.
        If WebUpdateRequired = False Then
            CountryCompHasBeenValidated = True
        Else
            ' The message is returned through e.Result, and its text is shown to the user as
            ' written.
            e.Result = "It is currently not possible to connect to the web. Detaild Results including the last heat was not updated!"
        End If

    End Sub

    ''' <summary>
    ''' The completion handler is empty, so the message placed in e.Result is not read here.
    ''' </summary>
    Private Sub bgw_UpdateDetailedResults_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_UpdateDetailedResults.RunWorkerCompleted

    End Sub

End Class
