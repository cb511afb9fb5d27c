' Keeps a competition's sessions, heats, races, lines and per-unit results in shared dictionaries,
' and turns some of that state into text lines. Each ChOss property wraps one dictionary. It
' builds a string key with Comp.Key from its indices, returns a default when the key is absent,
' and adds or overwrites when set. Many per-line properties first look up the unit ID through
' Draw(s, h, l) and then key the value by unit and session, so a line's draw must be set before
' those values can be reached. The Comp Save_ functions walk their dictionaries and emit "Name,
' Key=..., Value=..." lines, keeping only entries whose session or unit still falls within the
' current counts or ID list.
Partial Public Module M3b

    Partial Public NotInheritable Class Comp

        ''' <summary>
        ''' These are Comp's own dictionaries and are separate from the private ChOss fields of the
        ''' same names. The Save_ functions read the text before the first "." of each key as a
        ''' session number.
        ''' </summary>
        Public Shared _numHeats As Dictionary(Of String, Integer)
        Public Shared _numLines As Dictionary(Of String, Integer)

        ''' <summary>
        ''' Its entries are written out by Save_OssDraw as "OssDraw" lines, subject to that
        ''' function's session, heat and line bounds.
        ''' </summary>
        Private Shared _ossDraw As Dictionary(Of String, String)


        ''' <summary>
        ''' Builds one "NumHeats, Key=k, Value=v" line, ended by CRLF, for each entry whose leading
        ''' session number does not exceed TotNumSessions(). The output follows the dictionary's
        ''' enumeration order.
        ''' </summary>
        Private Shared Function Save_NumHeats() As String

            Dim s As Integer
            Dim result As String = Nothing
            s = 0

            For Each item As KeyValuePair(Of String, Integer) In _numHeats
                s = KeyInteger1part(item.Key)
                ' Example: with TotNumSessions() = 3, a key "4.1" gives s = 4 and is skipped,
                ' while "3.1" is kept.
                If s <= TotNumSessions() Then
                    result = result & "NumHeats, Key=" & item.Key & ", Value=" & CStr(item.Value) & vbCrLf
                End If
            Next

            ' Returns Nothing when no entry qualifies, because result starts as Nothing. While
            ' lines are appended, the & operator treats that Nothing as an empty string.
            Return result

        End Function

        ''' <summary>
        ''' Same shape as Save_NumHeats, but the bound here is NumSessions rather than
        ''' TotNumSessions(), so the two can keep different sessions when those values differ.
        ''' </summary>
        Private Shared Function Save_NumLines() As String

            Dim h, s As Integer
            Dim result As String = Nothing
            s = 0
            h = 0

            For Each item As KeyValuePair(Of String, Integer) In _numLines
                s = KeyInteger1part(item.Key)
                If s <= NumSessions Then
                    result = result & "NumLines, Key=" & item.Key & ", Value=" & CStr(item.Value) & vbCrLf
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Writes a name only when its key is present in _unitID, so names stored under IDs that
        ''' are no longer in the list are left out of the output.
        ''' </summary>
        Private Shared Function Save_UnitName() As String

            Dim result As String = Nothing

            For Each item As KeyValuePair(Of String, String) In _unitName
                If _unitID.Contains(item.Key) Then
                    result = result & "UnitName, Key=" & item.Key & ", Value=" & item.Value & vbCrLf
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Emits an "OssDraw" line for each entry that passes the bounds test. It then separately
        ''' checks the key against _unitID.
        ''' </summary>
        Private Shared Function Save_OssDraw() As String

            Dim h, l, s As Integer
            Dim result As String = Nothing
            Dim prefix As String = Nothing

            For Each item As KeyValuePair(Of String, String) In _ossDraw
                ' prefix, s, h and l are passed ByRef, and the bounds test below uses whatever
                ' values they hold after this call.
                KeyValues(item.Key, prefix, s, h, l)
                ' AndAlso stops at the first failed bound, so NumHeats(s) is only read for an s
                ' within TotNumSessions(), and NumLines(s, h) only for an h within that count.
                ' Example: s = 2, NumHeats(2) = 4, h = 5 fails without NumLines being read.
                If s <= TotNumSessions() AndAlso h <= NumHeats(s) AndAlso l <= NumLines(s, h) Then
                    result = result & "OssDraw, Key=" & item.Key & ", Value=" & item.Value & vbCrLf
                End If
                If _unitID.Contains(item.Key) Then
                    result = result & "UnitName, Key=" & item.Key & ", Value=" & item.Value & vbCrLf
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns the text before the first "." in key, so "2.5" gives "2". If there is no dot,
        ''' InStr returns 0 and n becomes -1, and Left throws ArgumentException for a negative
        ''' length.
        ''' </summary>
        Private Shared Function KeyString1part(key As String) As String

            Dim n As Integer = InStr(key, ".") - 1
            Return Left(key, n)

        End Function

        ''' <summary>
        ''' Same split as KeyString1part, converted with CInt, so "12.3" gives 12. The same no-dot
        ''' condition applies, and a non-numeric prefix makes CInt throw InvalidCastException.
        ''' </summary>
        Private Shared Function KeyInteger1part(key As String) As Integer

            Dim n As Integer = InStr(key, ".") - 1
            Return CInt(Left(key, n))

        End Function

        Private Shared Sub KeyValues(_key As String, ByRef key1 As String, ByRef key2 As Integer, ByRef key3 As Integer, ByRef key4 As Integer)

            Dim separator As Char
            Dim count As Byte
            Dim positions(5) As Byte
            separator = "."c
            count = 0

            For i As Integer = 0 To _key.Length - 1
            Next i

        End Sub

        ''' <summary>
        ''' Returns True only for an exact, case-sensitive match in _unitID. List.Contains does this
        ''' with a linear scan.
        ''' </summary>
        Private Shared Function ThisUnitIdExists(uid As String) As Boolean

            If _unitID.Contains(uid) Then Return True
            Return False

        End Function

    End Class

    Partial Public NotInheritable Class ChOss


        ''' <summary>
        ''' Process-wide stage flags with no session key. They change only through the matching
        ''' properties below.
        ''' </summary>
        Private Shared _cftoFinals, _sessionsStarted, _semiFinalsStarted As Boolean, _finalsStarted As Boolean


        Private Shared _reSeed As Boolean, _numLowerFinals As Integer, _drawMode As String

        ''' <summary>
        ''' Counts keyed by Comp.Key(s) for heats, or Comp.Key(s, h) for races and lines. A missing
        ''' key reads as 0.
        ''' </summary>
        Private Shared _numHeats As New Dictionary(Of String, Integer)
        Private Shared _numRaces As New Dictionary(Of String, Integer)
        Private Shared _numLines As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Race entries keyed by (session, heat, race), and heat and race status keyed by (session,
        ''' heat) and (session, heat, race).
        ''' </summary>
        Private Shared _races As New Dictionary(Of String, String)
        Private Shared _hs As New Dictionary(Of String, HeatStatus)
        Private Shared _rs As New Dictionary(Of String, RaceStatus)
        Private Shared _advancedRacesMode As New Dictionary(Of String, Boolean)

        ''' <summary>
        ''' The list order defines the positions used by UnitIdFromIndex.
        ''' </summary>
        Private Shared _unitID As New List(Of String)
        ''' <summary>
        ''' Keyed by the raw unit ID, not by Comp.Key; see the UnitName properties.
        ''' </summary>
        Private Shared _unitName As New Dictionary(Of String, String)

        ''' <summary>
        ''' Maps Comp.Key(s, h, l) to the unit ID drawn on that line. Every property that takes (s,
        ''' h, l) and resolves a unit reads this dictionary first.
        ''' </summary>
        Private Shared _draw As New Dictionary(Of String, String)
        ''' <summary>
        ''' Keyed by Comp.Key(unit, session, race), so a value belongs to the unit rather than to
        ''' the line it was drawn on.
        ''' </summary>
        Private Shared _rre As New Dictionary(Of String, String)
        Private Shared _rrs As New Dictionary(Of String, String)

        Private Shared _usePP As New Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Keyed by Comp.Key(unit, session).
        ''' </summary>
        Private Shared _pp As New Dictionary(Of String, String)

        ''' <summary>
        ''' All four are keyed by Comp.Key(unit, session), so the heat a unit raced in is not part
        ''' of the key.
        ''' </summary>
        Private Shared _total As New Dictionary(Of String, String)
        Private Shared _cf As New Dictionary(Of String, String)
        Private Shared _gt As New Dictionary(Of String, String)
        Private Shared _pos As New Dictionary(Of String, String)

        Private Shared _finalStarted As New Dictionary(Of String, Boolean)
        Private Shared _finalStarted2nd As New Dictionary(Of String, Boolean)
        Private Shared _finalFinished As New Dictionary(Of String, Boolean)

        ''' <summary>
        ''' Boolean flags keyed by Comp.Key(x). A missing key reads as False.
        ''' </summary>
        Private Shared _savedUpdatesInUnit As New Dictionary(Of String, Boolean)
        Private Shared _savedUpdatesInFinal As New Dictionary(Of String, Boolean)
        Private Shared _recalcFinal As New Dictionary(Of String, Boolean)

        ''' <summary>
        ''' _tbeF is keyed by Comp.Key(h). Position and group are keyed by Comp.Key(unit) alone, so
        ''' each unit holds one value across sessions.
        ''' </summary>
        Private Shared _tbeF As New Dictionary(Of String, Boolean)
        Private Shared _tbeFPos As New Dictionary(Of String, String)
        Private Shared _tbeFGroup As New Dictionary(Of String, String)


        ''' <summary>
        ''' A missing session reads as 0, so loops such as "For h = 1 To NumHeats(s)" run no
        ''' iterations for sessions that were never set.
        ''' </summary>
        Shared Property NumHeats(s As Integer) As Integer
            Get

                Dim key As String = Comp.Key(s)
                If _numHeats.ContainsKey(key) Then
                    Return _numHeats(key)
                Else
                    Return 0
                End If
            End Get
            Set(value As Integer)

                Dim key As String = Comp.Key(s)

                ' The first write adds the key and later writes overwrite it, so setting the same
                ' value twice leaves one entry.
                If Not _numHeats.ContainsKey(key) Then _numHeats.Add(key, value) Else _numHeats(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Keyed per (session, heat), with a default of 0 like NumHeats.
        ''' </summary>
        Shared Property NumRaces(s As Integer, h As Integer) As Integer
            Get

                Dim key As String = Comp.Key(s, h)
                If _numRaces.ContainsKey(key) Then
                    Return _numRaces(key)
                Else
                    Return 0
                End If
            End Get
            Set(value As Integer)

                Dim key As String = Comp.Key(s, h)

                If Not _numRaces.ContainsKey(key) Then _numRaces.Add(key, value) Else _numRaces(key) = value

            End Set
        End Property

        ''' <summary>
        ''' The line count per (session, heat) also bounds Save_OssDraw's line check.
        ''' </summary>
        Shared Property NumLines(s As Integer, h As Integer) As Integer
            Get

                Dim key As String = Comp.Key(s, h)
                If _numLines.ContainsKey(key) Then
                    Return _numLines(key)
                Else
                    Return 0
                End If
            End Get
            Set(value As Integer)

                Dim key As String = Comp.Key(s, h)

                If Not _numLines.ContainsKey(key) Then _numLines.Add(key, value) Else _numLines(key) = value

            End Set
        End Property


        '----------------------------------------------------------------------------------------------------------------------
        '                                       List of unitIDs methods
        ' base 0: index returns string    index >= 0          deliberately no error checking to trap error if index invalid
        ' base 1: index returns string    index = 1...n       selecteditem in listbox starts from 0 
        '----------------------------------------------------------------------------------------------------------------------

        Public Shared Function UnitIdFromIndex(index As Integer, base As Byte) As String

            ' An empty list returns Nothing before the index is used, so even an invalid index
            ' gives Nothing in that case.
            If _unitID.Count = 0 Then Return Nothing
            If base = 0 Then
                ' Example: a list of three IDs returns element 2 for base 0, index 2, and element
                ' 0 for base 1, index 1. An index outside the list throws
                ' ArgumentOutOfRangeException.
                Return _unitID(index)
            ElseIf base = 1 Then
                Return _unitID(index - 1)
            Else
                ' After the message the function reaches End Function without assigning a value,
                ' so it returns Nothing.
                MsgBox("Internal Error in Function UnitID, base = " & CStr(base))
            End If

        End Function

        ''' <summary>
        ''' Finds the first entry whose name equals unitName, in dictionary enumeration order, so
        ''' duplicate names resolve to one ID. With no match, FirstOrDefault yields a default
        ''' KeyValuePair whose Key is Nothing.
        ''' </summary>
        Public Shared Function UnitIdFromUnitName(unitName As String) As String
            Return (From item In _unitName
                    Where item.Value = unitName).FirstOrDefault().Key
        End Function

        '----------------------------------------------------------------------------------------------------------------------
        '                                       Advanced Race Mode
        '----------------------------------------------------------------------------------------------------------------------

        Shared Property AdvancedRacesMode(x As Integer) As Boolean
            Get

                Dim key As String = Comp.Key(x)
                ' AndAlso skips the indexer when the key is missing, so an unset session reads as
                ' False without throwing.
                Return _advancedRacesMode.ContainsKey(key) AndAlso _advancedRacesMode(key)

            End Get
            Set(value As Boolean)

                Dim key As String = Comp.Key(x)

                If Not _advancedRacesMode.ContainsKey(key) Then _advancedRacesMode.Add(key, value) Else _advancedRacesMode(key) = value

            End Set
        End Property



        ''' <summary>
        ''' Keyed by (session, heat, race). A missing key reads as "".
        ''' </summary>
        Shared Property Races(s As Integer, h As Integer, r As Integer) As String
            Get

                Dim key As String = Comp.Key(s, h, r)
                If _races.ContainsKey(key) Then Return _races(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(s, h, r)

                If Not _races.ContainsKey(key) Then _races.Add(key, value) Else _races(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Returns the unit ID on line l of heat h in session s, or "" when none has been drawn.
        ''' The unit-based properties below resolve their key through this.
        ''' </summary>
        Shared Property Draw(s As Integer, h As Integer, l As Integer) As String
            Get

                Dim key As String = Comp.Key(s, h, l)
                If _draw.ContainsKey(key) Then Return _draw(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(s, h, l)

                If Not _draw.ContainsKey(key) Then _draw.Add(key, value) Else _draw(key) = value

            End Set
        End Property

        ''' <summary>
        ''' A heat that was never set reads as HeatStatus.NotOpenedYet.
        ''' </summary>
        Shared Property HS(s As Integer, h As Integer) As HeatStatus
            Get

                Dim key As String = Comp.Key(s, h)
                If _hs.ContainsKey(key) Then Return _hs(key) Else Return HeatStatus.NotOpenedYet

            End Get
            Set(value As HeatStatus)

                Dim key As String = Comp.Key(s, h)

                If Not _hs.ContainsKey(key) Then _hs.Add(key, value) Else _hs(key) = value

            End Set
        End Property

        ''' <summary>
        ''' A race that was never set reads as RaceStatus.NotOpenedYet.
        ''' </summary>
        Shared Property RS(s As Integer, h As Integer, r As Integer) As RaceStatus
            Get

                Dim key As String = Comp.Key(s, h, r)
                If _rs.ContainsKey(key) Then Return _rs(key) Else Return RaceStatus.NotOpenedYet

            End Get
            Set(value As RaceStatus)

                Dim key As String = Comp.Key(s, h, r)

                If Not _rs.ContainsKey(key) Then _rs.Add(key, value) Else _rs(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Direct form keyed by (unit, session, race). It shares storage with the four-argument
        ''' overload.
        ''' </summary>
        Shared Property RRE(u As String, s As Integer, r As Integer) As String
            Get

                Dim key As String = Comp.Key(u, s, r)
                If _rre.ContainsKey(key) Then Return _rre(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(u, s, r)

                If Not _rre.ContainsKey(key) Then _rre.Add(key, value) Else _rre(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Resolves the unit through Draw(s, h, l) and then uses the same Comp.Key(uID, s, r) as
        ''' RRE(u, s, r). Heat and line only pick the unit, so a value written through either
        ''' overload can be read through the other.
        ''' </summary>
        Shared Property RRE(s As Integer, h As Integer, r As Integer, l As Integer) As String
            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                ' VB string equality treats Nothing as "", so either test catches an empty line
                ' and returns "" without a lookup.
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s, r)
                If _rre.ContainsKey(key) Then Return _rre(key) Else Return ""

            End Get
            Set(value As String)

                ' The setter builds the key from whatever Draw returns, an empty draw included.
                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s, r)

                If Not _rre.ContainsKey(key) Then _rre.Add(key, value) Else _rre(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Same resolution as RRE, storing into _rrs under Comp.Key(uID, s, r).
        ''' </summary>
        Shared Property RRS(s As Integer, h As Integer, r As Integer, l As Integer) As String
            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s, r)
                If _rrs.ContainsKey(key) Then Return _rrs(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s, r)

                If Not _rrs.ContainsKey(key) Then _rrs.Add(key, value) Else _rrs(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Direct form keyed by (unit, session). It is shared with PP(s, h, l).
        ''' </summary>
        Shared Property PP(u As String, s As Integer) As String
            Get

                Dim key As String = Comp.Key(u, s)
                If _pp.ContainsKey(key) Then Return _pp(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(u, s)

                If Not _pp.ContainsKey(key) Then _pp.Add(key, value) Else _pp(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Example: if Draw(2, 1, 3) is "u7", this reads the same entry as PP("u7", 2).
        ''' </summary>
        Shared Property PP(s As Integer, h As Integer, l As Integer) As String
            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s)
                If _pp.ContainsKey(key) Then Return _pp(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s)

                If Not _pp.ContainsKey(key) Then _pp.Add(key, value) Else _pp(key) = value

            End Set
        End Property


        ''' <summary>
        ''' Keyed by (unit, session). If a unit is drawn in two heats of one session, both lines
        ''' read and write the same total.
        ''' </summary>
        Shared Property Total(s As Integer, h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s)
                If _total.ContainsKey(key) Then Return _total(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s)

                If Not _total.ContainsKey(key) Then _total.Add(key, value) Else _total(key) = value

            End Set

        End Property

        ''' <summary>
        ''' Same unit-and-session keying as Total, stored in _cf.
        ''' </summary>
        Shared Property CF(s As Integer, h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s)
                If _cf.ContainsKey(key) Then Return _cf(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s)

                If Not _cf.ContainsKey(key) Then _cf.Add(key, value) Else _cf(key) = value

            End Set

        End Property


        ''' <summary>
        ''' Same unit-and-session keying as Total, stored in _gt.
        ''' </summary>
        Shared Property GT(s As Integer, h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s)
                If _gt.ContainsKey(key) Then Return _gt(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s)

                If Not _gt.ContainsKey(key) Then _gt.Add(key, value) Else _gt(key) = value

            End Set

        End Property


        ''' <summary>
        ''' Same unit-and-session keying as Total, stored in _pos.
        ''' </summary>
        Shared Property Pos(s As Integer, h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(s, h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID, s)
                If _pos.ContainsKey(key) Then Return _pos(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(s, h, l)
                Dim key As String = Comp.Key(uID, s)

                If Not _pos.ContainsKey(key) Then _pos.Add(key, value) Else _pos(key) = value

            End Set

        End Property



        ''' <summary>
        ''' Keyed per heat through Comp.Key(h). An unset heat reads as False.
        ''' </summary>
        Shared Property TBeF(h As Integer) As Boolean
            Get

                Dim key As String = Comp.Key(h)
                Return _tbeF.ContainsKey(key) AndAlso _tbeF(key)

            End Get
            Set(value As Boolean)

                Dim key As String = Comp.Key(h)

                If Not _tbeF.ContainsKey(key) Then _tbeF.Add(key, value) Else _tbeF(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Keyed by Comp.Key(u) alone, so a unit has one value regardless of session.
        ''' </summary>
        Shared Property TBeFPos(u As String) As String
            Get

                Dim key As String = Comp.Key(u)
                If _tbeFPos.ContainsKey(key) Then Return _tbeFPos(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(u)

                If Not _tbeFPos.ContainsKey(key) Then _tbeFPos.Add(key, value) Else _tbeFPos(key) = value

            End Set
        End Property


        ''' <summary>
        ''' The session is fixed to Comp.LastFinal(), so h and l address a line in that session
        ''' only. The stored key is the unit's, so this shares entries with TBeFPos(u).
        ''' </summary>
        Shared Property TBeFPos(h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(Comp.LastFinal(), h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID)
                If _tbeFPos.ContainsKey(key) Then Return _tbeFPos(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(Comp.LastFinal(), h, l)
                Dim key As String = Comp.Key(uID)

                If Not _tbeFPos.ContainsKey(key) Then _tbeFPos.Add(key, value) Else _tbeFPos(key) = value

            End Set

        End Property

        ''' <summary>
        ''' Keyed by Comp.Key(u) and shared with TBeFGroup(h, l).
        ''' </summary>
        Shared Property TBeFGroup(u As String) As String

            Get

                Dim key As String = Comp.Key(u)
                If _tbeFGroup.ContainsKey(key) Then Return _tbeFGroup(key) Else Return ""

            End Get
            Set(value As String)

                Dim key As String = Comp.Key(u)

                If Not _tbeFGroup.ContainsKey(key) Then _tbeFGroup.Add(key, value) Else _tbeFGroup(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Resolves the unit on line l of heat h in Comp.LastFinal(), then reads or writes the
        ''' unit-keyed group.
        ''' </summary>
        Shared Property TBeFGroup(h As Integer, l As Integer) As String

            Get

                Dim uID As String = ChOss.Draw(Comp.LastFinal(), h, l)
                If uID = Nothing Or uID = "" Then Return ""
                Dim key As String = Comp.Key(uID)
                If _tbeFGroup.ContainsKey(key) Then Return _tbeFGroup(key) Else Return ""

            End Get
            Set(value As String)

                Dim uID As String = ChOss.Draw(Comp.LastFinal(), h, l)
                Dim key As String = Comp.Key(uID)

                If Not _tbeFGroup.ContainsKey(key) Then _tbeFGroup.Add(key, value) Else _tbeFGroup(key) = value

            End Set

        End Property

        ''' <summary>
        ''' Plain wrapper over _cftoFinals. It stays False until it is set.
        ''' </summary>
        Shared Property CFtoFinals() As Boolean
            Get
                Return _cftoFinals
            End Get
            Set(value As Boolean)
                _cftoFinals = value
            End Set
        End Property

        Shared Property SessionsStarted() As Boolean
            Get
                Return _sessionsStarted
            End Get
            Set(value As Boolean)
                _sessionsStarted = value
            End Set
        End Property

        Shared Property SemiFinalsStarted() As Boolean
            Get
                Return _semiFinalsStarted
            End Get
            Set(value As Boolean)
                _semiFinalsStarted = value
            End Set
        End Property

        Shared Property FinalsStarted() As Boolean
            Get
                Return _finalsStarted
            End Get
            Set(value As Boolean)
                _finalsStarted = value
            End Set
        End Property

        Shared Property ReSeed() As Boolean
            Get
                Return _reSeed
            End Get
            Set(value As Boolean)
                _reSeed = value
            End Set
        End Property


        ''' <summary>
        ''' Flag per Comp.Key(x). It reads False until it is set True.
        ''' </summary>
        Shared Property SavedUpdatesInUnit(x As Integer) As Boolean
            Get

                Dim key As String = Comp.Key(x)
                Return _savedUpdatesInUnit.ContainsKey(key) AndAlso _savedUpdatesInUnit(key)

            End Get
            Set(value As Boolean)

                Dim key As String = Comp.Key(x)

                If Not _savedUpdatesInUnit.ContainsKey(key) Then _savedUpdatesInUnit.Add(key, value) Else _savedUpdatesInUnit(key) = value

            End Set
        End Property

        Shared Property SavedUpdatesInFinal(x As Integer) As Boolean
            Get

                Dim key As String = Comp.Key(x)
                Return _savedUpdatesInFinal.ContainsKey(key) AndAlso _savedUpdatesInFinal(key)

            End Get
            Set(value As Boolean)

                Dim key As String = Comp.Key(x)

                If Not _savedUpdatesInFinal.ContainsKey(key) Then _savedUpdatesInFinal.Add(key, value) Else _savedUpdatesInFinal(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Flag per Comp.Key(x), stored in _recalcFinal. It reads False until it is set True.
        ''' </summary>
        Shared Property RecalcFinal(x As Integer) As Boolean
            Get

                Dim key As String = Comp.Key(x)
                Return _recalcFinal.ContainsKey(key) AndAlso _recalcFinal(key)

            End Get
            Set(value As Boolean)

                Dim key As String = Comp.Key(x)

                If Not _recalcFinal.ContainsKey(key) Then _recalcFinal.Add(key, value) Else _recalcFinal(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Holds Nothing until it is assigned.
        ''' </summary>
        Shared Property DrawMode() As String
            Get
                Return _drawMode
            End Get
            Set(value As String)
                _drawMode = value
            End Set
        End Property

        ''' <summary>
        ''' Holds 0 until it is assigned.
        ''' </summary>
        Shared Property NumLowerFinals() As Integer
            Get
                Return _numLowerFinals
            End Get
            Set(value As Integer)
                _numLowerFinals = value
            End Set
        End Property


        ''' <summary>
        ''' Unit IDs are used directly as keys, without Comp.Key. The auto-test message below shows
        ''' that IDs are expected to start with "u".
        ''' </summary>
        Shared Property UnitName(u As String) As String
            Get

                ' Because VB compares strings with Nothing as "", an empty ID also returns Nothing
                ' here rather than "".
                If u = Nothing Then Return Nothing

                ' And evaluates both operands. The check only shows a message during auto-test
                ' runs, and the lookup continues afterwards.
                If (M12.tpAutoTest = True) And IsNumeric(u) Then MsgBox("UnitName: UnitID is NOT prefixed with a 'u'")

                If u = Nothing Or u = "" Then Return ""
                Dim key As String = u
                If _unitName.ContainsKey(key) Then Return _unitName(key) Else Return ""

            End Get
            Set(value As String)

                ' The setter repeats the auto-test check and stores under the raw ID as given.
                If (M12.tpAutoTest = True) And IsNumeric(u) Then MsgBox("UnitName: UnitID is NOT prefixed with a 'u'")

                Dim key As String = u
                If Not _unitName.ContainsKey(key) Then _unitName.Add(key, value) Else _unitName(key) = value

            End Set
        End Property

        Shared Property UnitName(s As Integer, h As Integer, l As Integer) As String
            Get

                Dim u As String = ChOss.Draw(s, h, l)
                ' The draw value "uTB" is mapped to fixed text before any name lookup.
                If u = "uTB" Then Return "Unresolved TB"
                If u = Nothing Or u = "" Then Return ""
                Dim key As String = u

                If _unitName.ContainsKey(key) Then Return _unitName(key) Else Return ""

            End Get
            Set(value As String)

                ' Writes the name under whatever ID Draw returns for the line, so renaming through
                ' one line renames that unit on every line it is drawn.
                Dim u As String = ChOss.Draw(s, h, l)

                Dim key As String = u
                If Not _unitName.ContainsKey(key) Then _unitName.Add(key, value) Else _unitName(key) = value

            End Set
        End Property

        ''' <summary>
        ''' Scans sessions 1 to TotNumSessions() and returns the largest heat count, or 0 when there
        ''' are no sessions. Example: heat counts 3, 5 and 2 give 5.
        ''' </summary>
        Public Shared Function MaxUsedHeats() As Integer
            MaxUsedHeats = 0
            For j As Integer = 1 To Comp.TotNumSessions()
                If MaxUsedHeats < NumHeats(j) Then MaxUsedHeats = NumHeats(j)
            Next j
        End Function

        ''' <summary>
        ''' Scans every heat of every session and returns the largest race count. Heats beyond
        ''' NumHeats(j) are not visited.
        ''' </summary>
        Public Shared Function MaxUsedRaces() As Integer
            MaxUsedRaces = 0
            For j As Integer = 1 To Comp.TotNumSessions()
                For h As Integer = 1 To NumHeats(j)
                    If MaxUsedRaces < NumRaces(j, h) Then MaxUsedRaces = NumRaces(j, h)
                Next h
            Next j

        End Function


    End Class

End Module
