' Resolves ties among participants with equal points in one of three lists, by count back: a
' session's pre-result order, a seeding order, or a closed sorted heat. Once the method is past
' its guards, it collects unit IDs and points in list order and groups runs of adjacent equal
' points. For each tied unit it then counts how often that unit finished at each position across
' the races of a chosen session range. Each group's counts go to ResolveTBWithCB0, and the group's
' UnitID array after that call replaces the tied run in SesPreResUnitID, SesSeedingUnitID or the
' heat draw. In the heat case the heat's lines and positions are recomputed afterwards, and
' AutoTest mode can add a count-back report file and message boxes before the competition file is
' saved.
Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' TB0Type selects the list, and cH is read only for "Heat". Once past the guards, the method
    ''' ends by saving the competition file through M3.WriteCompFile, even when no ties exist,
    ''' unless non-silent AutoTest mode exits early.
    ''' </summary>
    Private Sub ExecuteCountBackSessionSeedingHeat(ByVal TB0Type As String, ByVal cS As Integer, ByVal cH As Integer, ByVal UpdateHeat As Boolean, ByVal Silent As Boolean)
        'TB0Type: "Session"(cS%), "Seeding"(cS%), "Heat"(cS%,cH%)
        'Update: True=Update, False=DontUpdate)
        'Silent: True=Silent, False=ReportMode(with msgboxes)

        If Not M12.tpTB0 Then Exit Sub

        ' Index of the next tie group to write back in CHECK 4, starting at 1.
        Dim xsv%
        ' Same variable as Resetok below, since Visual Basic names are case-insensitive; it is set
        ' when position ix holds a member of group xsv.
        Dim resetok As Boolean = False

        'Check valid parameters
        If (TB0Type <> "Session" And TB0Type <> "Seeding" And TB0Type <> "Heat") Then
            ' An unknown TB0Type stops here, before any data is read or saved.
            MsgBox("Internal Error. Invalied TB0Type!")
            Exit Sub
        End If

        '----Session/Seeding----
        'Check if TotalsOnly in this session. Then Exit Sub.
        If M3b.Comp.TotalsOnly Then Exit Sub

        ' Session count back is skipped for EF sessions.
        If TB0Type = "Session" Then
            '----Check if EF Session. Then Exit Sub.
            If M3b.Comp.isEF(cS) Then Exit Sub
        End If

        If TB0Type = "Seeding" Then
            ' Seeding count back applies only in Seeding draw mode, and never to EF, semi-final or
            ' final sessions.
            If M3b.Comp.DrawMode <> "Seeding" Then Exit Sub
            '----Check if EF Session. Then Exit Sub.
            If M3b.Comp.isEF(cS) Then Exit Sub
            '----Check if FinalSession. Then Exit Sub.
            If M3b.Comp.isSemiFinal(cS) Or M3b.Comp.isFinal(cS) Then Exit Sub
            ' The seeding order of cS is left unchanged once session cS + 1 is OpenStarted or
            ' Closed.
            If M3b.Comp.SessionStatus(cS + 1) = "OpenStarted" Or _
                                        M3b.Comp.SessionStatus(cS + 1) = "Closed" Then Exit Sub

            '##V7.0p-Only do count back in seeding in the last session if CFToFinals = true.
            If M3b.Comp.isLastSession(cS) AndAlso Not M3b.Comp.CFtoFinals Then Exit Sub
        End If

        '----Heat----
        If TB0Type = "Heat" Then
            ' Only heats whose status is ClosedSorted are processed.
            If M3b.Comp.OssHS(cS, cH) <> M14.HeatStatus.ClosedSorted Then Exit Sub
            '----Check if EF Session. Then Exit Sub.
            If M3b.Comp.isEF(cS) Then Exit Sub
        End If

        Dim i%, j%
        Dim Resolved As Boolean
        Dim CBinfoFilename As String
        Dim CBinfoWriter As IO.StreamWriter
        Dim FileFound As Boolean
        Dim counter As Integer
        Dim fi As System.IO.FileInfo
        Dim line As String
        Dim ix As Integer

        '--------------------------------------------------------------------
        ' Determine the start and end Session for CB0 TB0 check
        '-------------------------------------------------------------------- 

        Dim sess() As String, sespe(,) As String, sesp#()
        ' sespNewOrg(g) is the size of tie group g; sespe(g, k) is its k-th unit and sespCopy(g,
        ' k) that unit's points.
        Dim Ssp%, sespNewOrg%(), sespCopy#(,)
        ' pe(g, k) is a per-member marker filled after resolving.
        Dim pe(,) As String

        Dim Sse%, Ssess%, StartPosition%, EndPosition%, numoftp%
        Dim StartUnit%, EndUnit%, SStartLines%, SEndLines%, j2%

        If TB0Type = "Session" Then
            ' Session: the list is the pre-result order of session cS, scored by grand total or
            ' total.
            numoftp = M3b.Comp.OssNumTPI(cS)
            ReDim sess(numoftp)
            ReDim sesp(numoftp)

            For Sse = 1 To numoftp
                sess(Sse) = SesPreResUnitID(cS, Sse)
                sesp(Sse) = M3b.Comp.OssGTorTotal(SesPreResUnitID(cS, Sse), cS)
            Next
        End If

        If TB0Type = "Seeding" Then
            numoftp = M3b.Comp.OssNumTPI(cS)
            ReDim sess(numoftp)
            ReDim sesp(numoftp)

            For Sse = 1 To numoftp
                ' Seeding: IDs come from SesSeedingUnitID, but points are taken by position from
                ' SesPreResUnitID, so the two lists are paired index by index.
                sess(Sse) = SesSeedingUnitID(Sse)
                sesp(Sse) = M3b.Comp.OssGTorTotal(SesPreResUnitID(cS, Sse), cS)
            Next
        End If


        If TB0Type = "Heat" Then
            numoftp = M3b.Comp.OssNumLines(cS, cH)
            ReDim sess(numoftp)
            ReDim sesp(numoftp)

            For Ssess = 1 To numoftp
                ' Heat: units are taken in draw order, line by line.
                sess(Ssess) = M3b.Comp.OssDraw(cS, cH, Ssess)

                ' With CFtoFinals, session 1 uses its total and later sessions the grand total;
                ' without it, only the second double final uses the grand total.
                If M3b.Comp.CFtoFinals Then
                    If cS = 1 Then
                        sesp(Ssess) = M3b.Comp.OssTotal(sess(Ssess), cS)
                    Else
                        sesp(Ssess) = M3b.Comp.OssGT(sess(Ssess), cS)
                    End If
                Else
                    If M3b.Comp.isSecondDblFinal(cS) Then
                        sesp(Ssess) = M3b.Comp.OssGT(sess(Ssess), cS)
                    Else
                        sesp(Ssess) = M3b.Comp.OssTotal(sess(Ssess), cS)
                    End If
                End If
            Next
        End If

        ' Groups hold at least two units each, so a row bound of Ceiling(numoftp / 2) is enough;
        ' for example, 7 units give bound 4 for at most 3 groups.
        ReDim sespNewOrg(numoftp)
        ReDim sespe(Math.Ceiling(numoftp / 2), numoftp)
        ReDim sespCopy(Math.Ceiling(numoftp / 2), numoftp)
        ReDim pe(Math.Ceiling(numoftp / 2), numoftp)

        ' Scans for runs of adjacent equal points; for example, sesp = 10,8,8,8,5,5 gives group 1
        ' = positions 2–4 (size 3) and group 2 = positions 5–6 (size 2), so j = 2. Equal values
        ' that are not adjacent are not grouped.
        j = 0
        For Ssp = 1 To numoftp - 1
            If sesp(Ssp) = sesp(Ssp + 1) Then
                Resolved = True
                StartPosition = Ssp
                ' After this loop Ssp sits on the run's last index, and the For's Next then steps
                ' past the run so its members are not grouped again.
                While Ssp <= numoftp - 1 AndAlso sesp(Ssp) = sesp(Ssp + 1)
                    Ssp = Ssp + 1
                End While
                EndPosition = Ssp
                j = j + 1
                sespNewOrg(j) = EndPosition - StartPosition + 1
                For j2 = 1 To sespNewOrg(j)
                    sespe(j, j2) = sess(StartPosition - 1 + j2)
                    sespCopy(j, j2) = sesp(StartPosition - 1 + j2)
                    pe(j, j2) = ""
                Next
            End If
        Next

        ' In non-silent AutoTest mode, finding no groups ends the method here without saving;
        ' every other mode continues with j = 0 and still saves.
        If Not Silent Then
            If M12.tpAutoTest Then
                If j = 0 Then
                    Select Case TB0Type
                        Case "Session", "Seeding"
                            MsgBox("No TB0 groups found for " & TB0Type & " (S" & cS & ").", MsgBoxStyle.Information, "No TB0 groups found for " & TB0Type & " (S" & cS & ")")
                            Exit Sub
                        Case "Heat"
                            MsgBox("No TB0 groups found for " & TB0Type & " (S" & cS & ",H" & cH & ").", MsgBoxStyle.Information, "No TB0 groups found for a Sorted " & TB0Type & " (S" & cS & " H" & cH & ")")
                            Exit Sub
                    End Select

                End If
            End If
        End If

        ' Session: races of sessions 1 to cS count. SStartLines becomes the fewest lines of any
        ' heat in cS, starting from 9999 so the first heat always lowers it; heats with 6, 5 and 6
        ' lines give 5.
        If TB0Type = "Session" Then
            'Start and End Units for call to Count Back
            StartUnit = 1
            EndUnit = cS
            SStartLines = 9999
            For SEndLines = 1 To M3b.Comp.OssNumHeats(cS)
                If SStartLines > M3b.Comp.OssNumLines(cS, SEndLines) Then
                    SStartLines = M3b.Comp.OssNumLines(cS, SEndLines)
                End If
            Next
        End If

        ' Seeding uses the same range and line limit as Session.
        If TB0Type = "Seeding" Then
            'Start and End Units for call to Count Back
            StartUnit = 1
            EndUnit = cS
            SStartLines = 9999
            For SEndLines = 1 To M3b.Comp.OssNumHeats(cS)
                If SStartLines > M3b.Comp.OssNumLines(cS, SEndLines) Then
                    SStartLines = M3b.Comp.OssNumLines(cS, SEndLines)
                End If
            Next
        End If

        ' Heat: with CFtoFinals all sessions from 1 to cS count, otherwise only cS. The positions
        ' used equal this heat's line count.
        If TB0Type = "Heat" Then
            'Start and End Units for call to Count Back
            If M3b.Comp.CFtoFinals Then
                StartUnit = 1
            Else
                StartUnit = cS
            End If
            EndUnit = cS
            SStartLines = M3b.Comp.OssNumLines(cS, cH)
        End If

        Dim SCount As New System.Collections.ArrayList
        Dim AllResolved As Boolean
        Dim CBT0nn%(,,), CBarg$(,,)
        Dim FullGTIndex%, ID%, Id_nn%, h1%, h2%, h3%, h4%, h5%, SidxCountBack%
        Dim Unitfound As Boolean
        Dim HeatNumbpf%, LineNumbpf%
        Dim GTRace As Single
        Dim RerunSp%, Lines%, TB0grp%, TB0posInx%, PosInx2%, ixTB0grp%, ixL%, ixorg%
        Dim Tied() As Boolean, UnitID$(), CBArray%(,)
        Dim Found As Boolean

        AllResolved = True

        ' CBT0nn(group, member, position) counts the races where that member finished at that
        ' position, with the position bound set by MaxUsedLines.
        ReDim CBT0nn(j, pe.GetUpperBound(1), MaxUsedLines%)
        ReDim CBarg(j, pe.GetUpperBound(1), MaxUsedLines%)

        FullGTIndex = 0

        ' For each member and each counted session, the first heat and line where the member is
        ' drawn are found, and its result is ranked in every race of that heat.
        For ID = 1 To j 'ID = TB0 group
            For Id_nn = 1 To sespNewOrg(ID) 'Id_nn = unit in TBO group
                For h1 = StartUnit To EndUnit
                    Unitfound = False
                    For h2 = 1 To M3b.Comp.OssNumHeats(h1)
                        For h3 = 1 To M3b.Comp.OssNumLines(h1, h2)
                            If sespe(ID, Id_nn) = M3b.Comp.OssDraw(h1, h2, h3) Then
                                HeatNumbpf = h2
                                LineNumbpf = h3
                                Unitfound = True
                            End If
                            If Unitfound Then
                                Exit For
                            End If
                        Next
                        If Unitfound Then
                            Exit For
                        End If
                    Next
                    ' FullGTIndex rises only for the first member of the first group, so it counts
                    ' the races once for the report.
                    For h4 = 1 To M3b.Comp.OsxNumRaces(h1, HeatNumbpf)
                        If ID = 1 And Id_nn = 1 Then
                            FullGTIndex = FullGTIndex + 1
                        End If
                        GTRace = M4.GPC_StrToSng(M3b.Comp.OssRRE(h1, HeatNumbpf, h4, LineNumbpf))
                        SCount.Clear()
                        ' Sorting ascending then reversing gives descending order; provided all
                        ' results are below 999, this sentinel lands at index 0, making indexes 1
                        ' to lines the finishing positions, highest result first.
                        SCount.Add(999.0F)
                        For h5 = 1 To M3b.Comp.OssNumLines(h1, HeatNumbpf)
                            SCount.Add(M4.GPC_StrToSng(M3b.Comp.OssRRE(h1, HeatNumbpf, h4, h5)))
                        Next
                        SCount.Sort()
                        SCount.Reverse()
                        ' The first match gives the position, so equal results share the better
                        ' place. For results 3,5,5,1 the list is 999,5,5,3,1: both units on 5 get
                        ' a 1st, the unit on 3 a 3rd and the unit on 1 a 4th.
                        For SidxCountBack = 1 To M3b.Comp.OssNumLines(h1, HeatNumbpf)
                            If GTRace = CSng(SCount.Item(SidxCountBack)) Then
                                CBT0nn(ID, Id_nn, SidxCountBack) = CBT0nn(ID, Id_nn, SidxCountBack) + 1

                                Exit For

                            End If
                        Next
                    Next
                Next
            Next
        Next

        'Initialize for reruns of ResolveTBWithCB0
        RerunSp = 1

        '-----------------------------------------------
        ' CHECK 1: Fill out CountBackInfo is AutoTest
        '-------------------------------------------------
        If M12.tpAutoTest And M12.tp_PrintCountBackInfo Then

            Dim tr As IO.StreamReader
            Try
                ' Reads one line from a fixed AutoTest file; any failure to open or read it is
                ' ignored.
                tr = New IO.StreamReader("D:\AutoTestTemp\OSSupdate.txt")
                Try
                    line = tr.ReadLine()
                Finally
                    If tr IsNot Nothing Then
                        tr.Dispose()
                    End If

                End Try
            Catch ex As Exception
            End Try


            'Try to create the directory.
            Try
                ' A failure to create the print folder is shown but does not stop the report.
                IO.Directory.CreateDirectory(M12.spFullPrintFolderName)
            Catch e As Exception
                MsgBox(e.Message)
            End Try

            'Find an available name
            FileFound = False
            counter = 0
            ' counter rises from 1 until no file with that _v number exists, so earlier reports
            ' are kept; if _v1 and _v2 exist, _v3 is created.
            While FileFound = False
                counter = counter + 1
                If TB0Type = "Session" Or TB0Type = "Seeding" Then
                    CBinfoFilename = M12.spFullPrintFolderName & "CountBackInfo0_" & TB0Type & "_s" & cS & "_v" & counter & ".txt"
                End If
                If TB0Type = "Heat" Then
                    CBinfoFilename = M12.spFullPrintFolderName & "CountBackInfo0_" & TB0Type & "_s" & cS & "_h" & cH & "_v" & counter & ".txt"
                End If
                fi = New System.IO.FileInfo(CBinfoFilename)
                If fi.Exists = False Then
                    FileFound = True
                End If
            End While

            'Open file for text output
            CBinfoWriter = IO.File.CreateText(CBinfoFilename)

            If TB0Type = "Session" Or TB0Type = "Seeding" Then
                CBinfoWriter.WriteLine("This is CountBackInfo (" & TB0Type & ") for Session " & cS & ".")
            End If
            If TB0Type = "Heat" Then
                CBinfoWriter.WriteLine("This is CountBackInfo (" & TB0Type & ") for Session " & cS & ", Heat " & cH & ".")
            End If

            If j > 0 Then
                CBinfoWriter.WriteLine(vbCrLf & "Start Session = " & StartUnit & ", EndSession = " & EndUnit & ".")
                CBinfoWriter.WriteLine(vbCrLf & "Total number of Races used = " & FullGTIndex & ".")
                CBinfoWriter.WriteLine(vbCrLf & "Number of Lines that will be used = " & SStartLines)
            Else
                CBinfoWriter.WriteLine(vbCrLf & "There was no TB0 info for this Session/Seeding/Heat.")
            End If

            ' Lines is the MaxUsedLines bound, so every position slot is printed, including slots
            ' past the heat's lines, which stay 0.
            Lines = CBT0nn.GetUpperBound(2)

            For TB0grp = 1 To j
                CBinfoWriter.WriteLine("")
                CBinfoWriter.WriteLine("")
                CBinfoWriter.WriteLine("**********************************************************")
                CBinfoWriter.WriteLine("TB0 group " & TB0grp & ":")

                For ix = 1 To sespNewOrg(TB0grp)
                    CBinfoWriter.WriteLine("")
                    CBinfoWriter.WriteLine("  " & M3b.Comp.UnitName(sespe(TB0grp, ix)) & ":")
                    For TB0posInx = 1 To Lines

                        CBinfoWriter.WriteLine("    Number of " & TB0posInx & ". positions = " & CBT0nn(TB0grp, ix, TB0posInx))

                    Next

                Next

            Next

            CBinfoWriter.Close()

        End If

        ' The number of positions passed to the resolver is SStartLines. In Session and Seeding
        ' modes, places beyond the smallest heat in cS are therefore not compared.
        Dim PosInx%

        '-----------------------------------------------
        ' CHECK 3: Create the CB0 array for all possible TB0 results
        '-----------------------------------------------
        PosInx = SStartLines

        'Loop through all TB0 groups

        For TB0grp% = 1 To j

            ' New T(n) {} gives bounds 0 to n; index 0 stays unused so members remain 1-based like
            ' sespe.
            UnitID = New String(sespNewOrg(TB0grp)) {}

            For ix = 1 To sespNewOrg(TB0grp)
                UnitID(ix) = sespe(TB0grp, ix)
            Next


            Tied = New Boolean(sespNewOrg(TB0grp)) {}

            CBArray = New Integer(PosInx, sespNewOrg(TB0grp)) {}

            ' Copies the counts transposed into CBArray(position, member).
            For PosInx2 = 1 To PosInx
                For Ix = 1 To sespNewOrg(TB0grp)
                    CBArray(PosInx2, Ix) = CBT0nn(TB0grp, Ix, PosInx2)
                Next
            Next

            ' After this call, UnitID is read back as the group's new order and Tied as each
            ' member's outcome.
            ResolveTBWithCB0(1, sespNewOrg(TB0grp), UnitID, Tied, CBArray)
            'Check if TB0 or not. True = TB0 
            For Ix = 1 To sespNewOrg(TB0grp)

                ' pe records the member's index when Tied is True and "" otherwise.
                If (Tied(Ix) = True) Then
                    pe(TB0grp, Ix) = Ix
                Else
                    pe(TB0grp, Ix) = ""
                End If
                sespe(TB0grp, Ix) = UnitID(Ix)
            Next

            ' Any member with Tied False clears AllResolved, which selects the extra "not able to
            ' resolve" message below.
            For ix = 1 To sespNewOrg(TB0grp)
                If Tied(ix) = False Then
                    AllResolved = False
                End If
            Next
        Next

        ''-----------------------------------------------
        ''CHECK 4: Take ISR back to session use
        ''-----------------------------------------------
        xsv = 1

        ' Walks the original list. When position ix holds any member of group xsv, positions ix to
        ' ix + size − 1 are overwritten with the group's new order and xsv moves on. After the
        ' last group, sespNewOrg(xsv) is 0, so nothing further matches.
        For ix = 1 To numoftp
            Resetok = False
            For ixTB0grp = 1 To sespNewOrg(xsv)
                Select Case TB0Type
                    Case "Session"
                        If sespe(xsv, ixTB0grp) = SesPreResUnitID(cS, ix) Then
                            Resetok = True
                        End If
                    Case "Seeding"
                        If sespe(xsv, ixTB0grp) = SesSeedingUnitID(ix) Then
                            Resetok = True
                        End If
                    Case "Heat"
                        If sespe(xsv, ixTB0grp) = M3b.Comp.OssDraw(cS, cH, ix) Then
                            Resetok = True
                        End If
                    Case Else
                        MsgBox("Internal Error!")

                End Select
            Next
            If Resetok Then
                Dim ixReorder As Integer = 0
                ' For example, a group of size 2 found at ix = 4 writes ixReorder 1 and 2 into
                ' positions 4 and 5.
                For ixL = ix To (sespNewOrg(xsv) + ix - 1)
                    ixReorder = ixReorder + 1
                    Select Case TB0Type
                        Case "Session"
                            Found = False
                            ixorg = 0
                            Do While (Not Found)
                                ixorg = ixorg + 1
                                If sespe(xsv, ixReorder) = sess(ixorg) Then
                                    Found = True
                                End If
                            Loop
                            ' Session writes back into the pre-result order, Seeding into
                            ' SesSeedingUnitID and Heat into the heat's draw.
                            SesPreResUnitID(cS, ixL) = sespe(xsv, ixReorder)
                        Case "Seeding"
                            SesSeedingUnitID(ixL) = sespe(xsv, ixReorder)
                        Case "Heat"
                            Found = False
                            ixorg = 0
                            Do While (Not Found)
                                ixorg = ixorg + 1
                                If sespe(xsv, ixReorder) = sess(ixorg) Then
                                    Found = True
                                End If
                            Loop
                            M3b.Comp.OssDraw(cS, cH, ixL) = sespe(xsv, ixReorder)
                        Case Else
                            MsgBox("Internal Error!")
                    End Select
                Next
                xsv = xsv + 1
                ix = ixReorder
            End If

        Next

        ' Once the heat draw is rewritten, each line is passed to AddUpOneLine with "Both" and
        ' FillInPositions is then run for the heat.
        If TB0Type = "Heat" Then
            For i = 1 To numoftp
                AddUpOneLine(cS, cH, i, "Both")
            Next
            FillInPositions(cS, cH)
        End If

        ' Messages appear only when not silent, at least one group exists, and AutoTest is on.
        If Not Silent Then
            If j > 0 Then
                If M12.tpAutoTest Then
                    Select Case TB0Type
                        Case "Session"
                            MsgBox("The summary results for this session contained some participants that had the same points." & vbCrLf & vbCrLf & "This has been resolved using Count Back.", MsgBoxStyle.OkOnly, "Automatic Count Back Resolving for Session (S" & cS & ")")
                            ' The second message follows the first when any member ended with Tied
                            ' False.
                            If Not AllResolved Then
                                MsgBox("The summary results for this session contained some participants that had the same points." & vbCrLf & vbCrLf & "Count Back was not able to resolve all issues." & vbCrLf & vbCrLf & "Failed issues was resolved using a random draw.", MsgBoxStyle.OkOnly, "Automatic Count Back Failed for Session (S" & cS & ")")
                            End If
                        Case "Seeding"
                            MsgBox("The sorted results for this session used for determining the sequence and population for the next session contained some participants that had the same points." & vbCrLf & vbCrLf & "This has been resolved using Count Back.", MsgBoxStyle.OkOnly, "Automatic Count Back Resolving for Seeding (S" & cS & ")")
                            If Not AllResolved Then
                                MsgBox("The sorted results for this session contained some participants that had the same points." & vbCrLf & vbCrLf & "Count Back was not able to resolve all issues." & vbCrLf & vbCrLf & "Failed issues was resolved using a random draw.", MsgBoxStyle.OkOnly, "Automatic Count Back Failed for Seeding (S" & cS & ")")
                            End If

                        Case "Heat"
                            MsgBox("The sorted results for this heat contained some participants that had the same points." & vbCrLf & vbCrLf & "This has been resolved using Count Back.", MsgBoxStyle.OkOnly, "Automatic Count Back Resolving for a Sorted Heat (S" & cS & " H" & cH & ")")
                            If Not AllResolved Then
                                MsgBox("The sorted results for this heat contained some participants that had the same points." & vbCrLf & vbCrLf & "Count Back was not able to resolve all issues." & vbCrLf & vbCrLf & "Failed issues was resolved using a random draw.", MsgBoxStyle.OkOnly, "Automatic Count Back Failed for a Sorted Heat (S" & cS & " H" & cH & ")")
                            End If
                    End Select

                End If
            End If

        End If

        '----------------------------------------------------------

        M3.WriteCompFile(M12.sp_CompFileName)

    End Sub

End Class
