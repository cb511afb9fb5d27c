' Keeps the shared collections that describe sessions, heats, races, lines and units, and provides
' helpers to size, fill, expose and clear them. The sizing functions walk sessions 1 to
' Comp.TotNumSessions and heats 1 to NumHeats(s), reading NumLines for each heat. Every Initiate
' method first clears its collection and then copies all the given pairs, so a reload replaces the
' stored state rather than merging into it. The All functions hand those collections back to
' callers. FinalStarted and FinalStarted2nd flag which heats of a final session already hold a
' result, and ClearDict empties one collection chosen by name.
Partial Public Module M3b
   Partial Public NotInheritable Class ChOss
      ''' <summary>
      ''' Finds the largest NumLines over every heat of every session, or 0 when there are no
      ''' sessions or heats. For example, heats with 6 and 8 lines in session 1 and 5 lines in
      ''' session 2 give 8.
      ''' </summary>
      Public Shared Function MaxUsedLines() As Integer
         Dim MaxL = 0
         For s = 1 To Comp.TotNumSessions
            For h = 1 To NumHeats(s)
               If MaxL < NumLines(s, h) Then MaxL = NumLines(s, h)
            Next
         Next
         Return MaxL
      End Function
      ''' <summary>
      ''' Takes the largest per-session total from NumTPIs. For example, a session whose two heats
      ''' have 6 and 8 lines counts 14, which beats a session totalling 10.
      ''' </summary>
      Public Shared Function MaxUsedTPIs() As Integer
         Dim MaxL = 0
         For s = 1 To Comp.TotNumSessions
            If MaxL < NumTPIs(s) Then MaxL = NumTPIs(s)
         Next
         Return MaxL
      End Function
      Public Shared Function TotNumTPIs() As Integer
         ' Counts the entries in _unitID rather than summing lines, so this total can differ from
         ' the NumTPIs sums.
         Return _unitID.Count
      End Function

      ''' <summary>
      ''' Every key of _unitName is read as "u" followed by an integer: Substring(1) drops the first
      ''' character, and CInt throws if what remains is not numeric. Numbers left free by gaps are
      ''' never reused, so the keys u1, u4 and u2 give "u5". With no names at all, the result is
      ''' "u1".
      ''' </summary>
      Public Shared Function NextFreeUnitID() As String
         If _unitName.Count = 0 Then Return "u1"
         Dim highUnit = 0
         For u = 0 To _unitName.Count - 1
            If highUnit < CInt(_unitName.Keys.ElementAtOrDefault(u).Substring(1)) _
            Then highUnit = CInt(_unitName.Keys.ElementAtOrDefault(u).Substring(1))
         Next
         ' In VB, + binds tighter than &, so highUnit 4 yields "u5" and not "u41".
         Return "u" & highUnit + 1
      End Function
      ''' <summary>
      ''' Appends newID and returns True only when it is not already in _unitID. A duplicate shows a
      ''' message box and returns False with the list unchanged. The tpAutoTest check only warns
      ''' about a purely numeric id; that id is still added if it is new.
      ''' </summary>
      Public Shared Function AddNewUniqueUnitID(ByVal newID As String) As Boolean
'check if newID is a legal UnitID = does it start with u followed with # and unique in term of _unitID.Contains(newID)
         If tpAutoTest AndAlso IsNumeric(newID) _
         Then MsgBox("AddNewUniqueUnitID: UnitID is NOT prefixed with a 'u'")
         If Not _unitID.Contains(newID) Then
            _unitID.Add(newID)
            Return True
         End If
         MsgBox("AddNewUniqueUnitID(): unitID " & newID & " already exists!")
         Return False
      End Function
      ''' <summary>
      ''' Keeps the order of the given list and does not filter out duplicates, unlike
      ''' AddNewUniqueUnitID.
      ''' </summary>
      Public Shared Sub InitiateUnitIDs(ByVal newUnitIDs As List(Of String))
         _unitID.Clear()
         For Each newID In newUnitIDs
            _unitID.Add(newID)
         Next
      End Sub
      ''' <summary>
      ''' Clear runs before the copy. If the argument is the very dictionary returned by
      ''' AllUnitNames, it gets emptied first and nothing is copied back. The other dictionary
      ''' Initiate methods below follow the same pattern.
      ''' </summary>
      Public Shared Sub InitiateUnitNames(ByVal newValues As Dictionary(Of String, String))
         _unitName.Clear()
         For Each pair In newValues
            _unitName.Add(pair.Key, pair.Value)
         Next
      End Sub

      ''' <summary>
      ''' The keys are stored as strings, so callers must build them in the same format that
      ''' NumHeats and NumLines look them up with.
      ''' </summary>
      Public Shared Sub InitiateNumHeats(ByVal newValues As Dictionary(Of String, Integer))
         _numHeats.Clear()
         For Each pair In newValues
            _numHeats.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateNumRaces(ByVal newValues As Dictionary(Of String, Integer))
         _numRaces.Clear()
         For Each pair In newValues
            _numRaces.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateNumLines(ByVal newValues As Dictionary(Of String, Integer))
         _numLines.Clear()
         For Each pair In newValues
            _numLines.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateDraw(ByVal newValues As Dictionary(Of String, String))
         _draw.Clear()
         For Each pair In newValues
            _draw.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateRaces(ByVal newValues As Dictionary(Of String, String))
         _races.Clear()
         For Each pair In newValues
            _races.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateRRE(ByVal newValues As Dictionary(Of String, String))
         _rre.Clear() 'string = s,tpid
         For Each pair In newValues
            _rre.Add(pair.Key, pair.Value)
         Next
      End Sub

      Public Shared Sub InitiateRRS(ByVal newValues As Dictionary(Of String, String))
         _rrs.Clear() 'string = s,tpid
         For Each pair In newValues
            _rrs.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiatePP(ByVal newValues As Dictionary(Of String, String))
         _pp.Clear()
         For Each pair In newValues
            _pp.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateTotal(ByVal newValues As Dictionary(Of String, String))
         _total.Clear()
         For Each pair In newValues
            _total.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateCF(ByVal newValues As Dictionary(Of String, String))
         _cf.Clear()
         For Each pair In newValues
            _cf.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateGT(ByVal newValues As Dictionary(Of String, String))
         _gt.Clear()
         For Each pair In newValues
            _gt.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiatePos(ByVal newValues As Dictionary(Of String, String))
         _pos.Clear() 'string key = "s,tpid", string pos = nF,or nH
         For Each pair In newValues
            _pos.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateAdvancedRacesMode( _
                                                 ByVal newValues As Dictionary(Of String, Boolean))
         _advancedRacesMode.Clear()
         For Each pair In newValues
            _advancedRacesMode.Add(pair.Key, pair.Value)
         Next
      End Sub
      ''' <summary>
      ''' Copies the HeatStatus values as they are given; the status entries for a heat are replaced
      ''' only by a full reload like this one.
      ''' </summary>
      Public Shared Sub InitiateHS(ByVal newValues As Dictionary(Of String, HeatStatus))
         _hs.Clear()
         For Each pair In newValues
            _hs.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateRS(ByVal newValues As Dictionary(Of String, RaceStatus))
         _rs.Clear()
         For Each pair In newValues
            _rs.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateTBeF(ByVal newValues As Dictionary(Of String, Boolean))
         _tbeF.Clear()
         For Each pair In newValues
            _tbeF.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateTBeFPos(ByVal newValues As Dictionary(Of String, String))
         _tbeFPos.Clear()
         For Each pair In newValues
            _tbeFPos.Add(pair.Key, pair.Value)
         Next
      End Sub
      Public Shared Sub InitiateTBeFGroup(ByVal newValues As Dictionary(Of String, String))
         _tbeFGroup.Clear()
         For Each pair In newValues
            _tbeFGroup.Add(pair.Key, pair.Value)
         Next
      End Sub


      Public Shared Function AllUnitIDs() As List(Of String)
         ' ToList returns a new list, so callers can change the result without touching _unitID.
         ' The dictionary getters below instead return the stored dictionaries themselves.
         Return _unitID.ToList()
      End Function

      Public Shared Function AllUnitNames() As Dictionary(Of String, String)
         ' Changes a caller makes to this dictionary change the stored unit names directly.
         Return _unitName
      End Function
      Public Shared Function AllNumHeats() As Dictionary(Of String, Integer)
         Return _numHeats
      End Function
      Public Shared Function AllNumRaces() As Dictionary(Of String, Integer)
         Return _numRaces
      End Function
      Public Shared Function AllNumLines() As Dictionary(Of String, Integer)
         Return _numLines
      End Function
      Public Shared Function AllDraw() As Dictionary(Of String, String)
         Return _draw
      End Function
      Public Shared Function AllRaces() As Dictionary(Of String, String)
         Return _races
      End Function
      Public Shared Function AllRRE() As Dictionary(Of String, String)
         Return _rre
      End Function
      Public Shared Function AllRRS() As Dictionary(Of String, String)
         Return _rrs
      End Function
      Public Shared Function AllPP() As Dictionary(Of String, String)
         Return _pp
      End Function
      Public Shared Function AllTotal() As Dictionary(Of String, String)
         Return _total
      End Function
      Public Shared Function AllCF() As Dictionary(Of String, String)
         Return _cf
      End Function
      Public Shared Function AllGT() As Dictionary(Of String, String)
         Return _gt
      End Function
      Public Shared Function AllPos() As Dictionary(Of String, String)
         Return _pos
      End Function
      Public Shared Function AllAdvancedRacesMode() As Dictionary(Of String, Boolean)
         Return _advancedRacesMode
      End Function
      Public Shared Function AllHS() As Dictionary(Of String, HeatStatus)
         Return _hs
      End Function
      Public Shared Function AllRS() As Dictionary(Of String, RaceStatus)
         Return _rs
      End Function
      Public Shared Function AllTBeF() As Dictionary(Of String, Boolean)
         Return _tbeF
      End Function
      Public Shared Function AllTBeFPos() As Dictionary(Of String, String)
         Return _tbeFPos
      End Function
      Public Shared Function AllTBeFGroup() As Dictionary(Of String, String)
         Return _tbeFGroup
      End Function

      ''' <summary>
      ''' Sums NumLines over the heats of session s by assigning to the function name. A session
      ''' with no heats gives 0, and heats of 6 and 8 lines give 14.
      ''' </summary>
      Public Shared Function NumTPIs(ByVal s As Integer) As Integer
         NumTPIs = 0
         For h = 1 To NumHeats(s)
            NumTPIs += NumLines(s, h)
         Next
      End Function
      ''' <summary>
      ''' Treats the last session (Comp.TotNumSessions) as the final and reports whether heat cH has
      ''' any non-empty draw entry.
      ''' </summary>
      Public Shared Function FinalPopulated(cH As Integer) As Boolean
         Dim s As Integer
         s = Comp.TotNumSessions
         If Comp.NumFinals > 0 Then
            ' If every draw in the heat is empty, the loop ends without a Return and the function
            ' yields False, the default value of a Boolean function.
            For l = 1 To NumLines(s, cH)
               If Draw(s, cH, l) <> "" Then Return True
            Next
         Else
            Return False
         End If
      End Function
      ''' <summary>
      ''' Returns an array indexed by heat number; New Boolean(n) creates n + 1 elements, so index 0
      ''' stays unused and False.
      ''' </summary>
      Public Shared Function FinalStarted() As Boolean()
         Dim Fs, FsH As Integer
         Dim started() As Boolean
         If Comp.NumFinals = 0 Then
            ' With no finals, the array is sized from NumHeats(Comp.NumSessions) and is all False,
            ' so callers still get an array they can index.
            Return New Boolean(NumHeats(Comp.NumSessions)) {}
         End If
         ' Locates the first final session. For example, 5 total sessions with 2 trials give
         ' session 4.
         Fs = Comp.TotNumSessions - Comp.NumTrials + 1
         started = New Boolean(NumHeats(Fs)) {}
         ' In normal mode every race and line of each heat is checked through RRE. In totals-only
         ' mode the race dimension is skipped and Comp.OssTRRE is read per heat and line instead.
         If Not Comp.TotalsOnly Then
               For FsH = 1 To NumHeats(Fs)
                  For FsR = 1 To NumRaces(Fs, FsH)
                     For FsL = 1 To NumLines(Fs, FsH)
                        ' A heat is marked started once any single race-line entry is non-empty.
                        ' The loops keep running after a match, so later hits simply set the same
                        ' flag again.
                        If RRE(Fs, FsH, FsR, FsL) <> "" _
                            Then started(FsH) = True
                     Next
                  Next
               Next
         ElseIf Comp.TotalsOnly Then
            If tpAutoTest Then MsgBox("Not Here!")
            For FsH = 1 To Comp.OssNumHeats(Fs)
               For FsL = 1 To Comp.OssNumLines(Fs, FsH)
                  If Comp.OssTRRE(Fs, FsH, FsL) <> "" _
                  Then started(FsH) = True
               Next
            Next
         End If
         Return started
      End Function
      ''' <summary>
      ''' Runs the same scan as FinalStarted, but for the second final session.
      ''' </summary>
      Public Shared Function FinalStarted2nd() As Boolean()
         Dim Fs, FsH As Integer
         Dim started() As Boolean
         If Comp.NumFinals = 0 Then
            Return New Boolean(NumHeats(Comp.NumSessions)) {}
         End If
         If Comp.NumFinals >= 2 Then
            ' For example, 5 total sessions with 2 trials give session 5.
            Fs = Comp.TotNumSessions - Comp.NumTrials + 2
            ' Sized for the larger heat count, as each branch below loops over its own count.
            started = New Boolean(Math.Max(NumHeats(Fs), Comp.OssNumHeats(Fs))) {}
            If Not Comp.TotalsOnly Then
                  For FsH = 1 To NumHeats(Fs)
                     For FsR = 1 To NumRaces(Fs, FsH)
                        For FsL = 1 To NumLines(Fs, FsH)
                           If RRE(Fs, FsH, FsR, FsL) <> "" _
                               Then started(FsH) = True
                        Next
                     Next
                  Next
            ElseIf Comp.TotalsOnly Then
               If tpAutoTest Then MsgBox("Not Here!")
               For FsH = 1 To Comp.OssNumHeats(Fs)
                  For FsL = 1 To Comp.OssNumLines(Fs, FsH)
                     If Comp.OssTRRE(Fs, FsH, FsL) <> "" _
                     Then started(FsH) = True
                  Next
               Next
            End If
            Return started
         End If
         ' With exactly one final this returns Nothing, whereas with no finals it returns an
         ' all-False array. Callers must therefore check for Nothing before indexing.
         Return Nothing
      End Function
    ''' <summary>
    ''' The name has to match one of the Case strings exactly. Collections with no case here, such
    ''' as RRS, Total, CF, GT, Pos, the unit names and the TBeF ones, fall to Case Else. That branch
    ''' only shows a message under tpAutoTest; otherwise the call does nothing.
    ''' </summary>
    Public Shared Sub ClearDict(ByVal myDict As String)
       Select Case myDict  'clears dictionaries related to TPI/H prior to reload used for Undo
          Case "UnitID" : _unitID.Clear()
          Case "NumHeats" : _numHeats.Clear()
          Case "NumRaces" : _numRaces.Clear()
          Case "NumLines" : _numLines.Clear()
          Case "HS" : _hs.Clear()
          Case "RS" : _rs.Clear()
          Case "AdvancedRacesMode" : _advancedRacesMode.Clear()
          Case "HS" : _hs.Clear()
          Case "RS" : _rs.Clear()
          Case "Races" : _races.Clear()
          Case "Draw" : _draw.Clear()
          Case "RRE" : _rre.Clear()
          Case "PP" : _pp.Clear()
          Case "FinalStarted" : _finalStarted.Clear()
          Case "FinalStarted2nd" : _finalStarted2nd.Clear()
          Case "SavedUpdatesInUnit" : _savedUpdatesInUnit.Clear()
          Case "SavedUpdatesInFinal" : _savedUpdatesInFinal.Clear()
          Case "RecalcFinal" : _recalcFinal.Clear()
          Case Else : If tpAutoTest Then MsgBox("Sub ChOss.ClearDict can't Clear " & myDict)
       End Select
    End Sub
   End Class
End Module
