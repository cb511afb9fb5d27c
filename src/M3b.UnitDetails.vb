' Holds per-unit competition details as text in shared dictionaries on Comp, and exposes each
' detail as an indexed shared property. Most properties take a unit id and a pony/rider index y,
' merge them into one dictionary key with Comp.Key, and then read or write the matching
' dictionary; additional info is keyed by the unit id alone. Getters return an empty result for a
' null or empty unit id or for a key never set, while setters insert or overwrite without checking
' the unit id. The Oss helpers look up a unit from three draw coordinates and pass it on to the
' name and colour lookups. Two further functions turn a unit name or a list position back into a
' unit id.
Option Explicit On
Option Strict On
Option Infer Off

Imports ZalvaRel.M12
Imports ZalvaRel.M15
Imports ZalvaRel.M38
Imports ZalvaRel.M8
Imports ZalvaRel.M9
Imports ZalvaRel.M16
Imports ZalvaRel.M17
Imports ZalvaRel.M23
Imports ZalvaRel.M24
Imports ZalvaRel.M31
Imports ZalvaRel.M28
Imports ZalvaRel.M29
Imports ZalvaRel.M34
Imports ZalvaRel.M42
Imports ZalvaRel.M32
Imports GemBox.Spreadsheet


Partial Public Module M3b

Partial Public NotInheritable Class Comp

    ''' <summary>
    ''' Order matters here: UnitIdFromIndex reads this list by position, so reordering or removing
    ''' entries changes which id an index returns.
    ''' </summary>
    Private Shared _unitID As List(Of String)   ' List of existing Unit-IDs
    ''' <summary>
    ''' Each dictionary below holds one detail per key built by Comp.Key from a unit id and the
    ''' index y, so two riders or ponies of the same unit never share an entry. The properties use
    ''' these dictionaries directly, so each must already exist when a property is first read or
    ''' written.
    ''' </summary>
    Private Shared _riderStartNumber As Dictionary(Of String, String)
    Private Shared _ponyLicence As Dictionary(Of String, String)
    Private Shared _ponyAge As Dictionary(Of String, String)
    Private Shared _ponyHeight As Dictionary(Of String, String)
    Private Shared _ponySex As Dictionary(Of String, String)
    Private Shared _ponyOwner As Dictionary(Of String, String)
    Private Shared _guardianName As Dictionary(Of String, String)
    Private Shared _guardianPhone As Dictionary(Of String, String)
    Private Shared _guardianEmail As Dictionary(Of String, String)
    Private Shared _groomName As Dictionary(Of String, String)
    Private Shared _groomPhone As Dictionary(Of String, String)
    Private Shared _groomEmail As Dictionary(Of String, String)
    Private Shared _arenaPartyName As Dictionary(Of String, String)
    Private Shared _arenaPartyClub As Dictionary(Of String, String)
    Private Shared _assRefName As Dictionary(Of String, String)
    Private Shared _assRefClub As Dictionary(Of String, String)
    Private Shared _assRefLevel As Dictionary(Of String, String)
    Private Shared _assRefAge As Dictionary(Of String, String)
    ''' <summary>
    ''' Unlike its neighbours, this dictionary is keyed by the bare unit id, with no index, so each
    ''' unit holds exactly one additional-info value.
    ''' </summary>
    Private Shared _addInfo As Dictionary(Of String, String)
    Private Shared _nationality As Dictionary(Of String, String)

    ' yPony = 1..n
    Public Shared Property PonyLicence(ByVal u As String, y As Integer) As String
        Get
            ' In test mode a purely numeric unit id only raises a message box; execution
            ' continues, and the lookup still runs with the unprefixed id, which will normally
            ' find nothing.
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyLicence: UnitID is NOT prefixed with a 'u'")
            ' In VB string comparison Nothing equals "", so both tests match the same inputs, and
            ' a missing unit id returns "" before Comp.Key is ever called. The setter below has no
            ' such guard.
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            ' A key that was never set falls through to the empty-string return below.
            If _ponyLicence.ContainsKey(key) Then Return _ponyLicence.Item(key)
            Return "" ' never happens
        End Get
        Set(ByVal value As String)
            ' Setters repeat the test-mode prefix check but, unlike the getter, pass an empty or
            ' Nothing unit id straight on to Comp.Key.
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyLicence: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            ' Add-or-overwrite keeps only the last value written: setting "A1" and then "B2" for
            ' the same unit and index leaves "B2", and the getter returns "B2".
            If Not _ponyLicence.ContainsKey(key) Then _ponyLicence.Add(key, value) Else _ponyLicence(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as PonyLicence, with one difference in the getter's fallback value.
    ''' </summary>
    Public Shared Property PonyAge(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyAge: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _ponyAge.ContainsKey(key) Then Return _ponyAge.Item(key)
            ' An unset key yields Nothing here rather than "". Comparisons with "" still succeed
            ' in VB because Nothing = "" is True, but calling a member such as Length on the
            ' result would throw NullReferenceException.
            Return Nothing
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyAge: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _ponyAge.ContainsKey(key) Then _ponyAge.Add(key, value) Else _ponyAge(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Example: setting PonyHeight("u5", 2) to "148" adds a new entry, and reading PonyHeight("u5",
    ''' 2) returns "148". Reading PonyHeight("u5", 3) when it was never set returns "".
    ''' </summary>
    Public Shared Property PonyHeight(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyHeight: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _ponyHeight.ContainsKey(key) Then Return _ponyHeight.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyHeight: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _ponyHeight.ContainsKey(key) Then _ponyHeight.Add(key, value) Else _ponyHeight(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Free text like every other detail here; no check limits the values that may be stored.
    ''' </summary>
    Public Shared Property PonySex(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonySex: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _ponySex.ContainsKey(key) Then Return _ponySex.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonySex: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _ponySex.ContainsKey(key) Then _ponySex.Add(key, value) Else _ponySex(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Same get/set pattern as the other per-index details; the value is stored under Comp.Key(u,
    ''' y).
    ''' </summary>
    Public Shared Property PonyOwner(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyOwner: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _ponyOwner.ContainsKey(key) Then Return _ponyOwner.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyOwner: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _ponyOwner.ContainsKey(key) Then _ponyOwner.Add(key, value) Else _ponyOwner(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The guardian fields (name, phone, email) are three separate dictionaries sharing the same
    ''' key, so a guardian's details stay matched only while callers use the same u and y for all
    ''' three.
    ''' </summary>
    Public Shared Property GuardianName(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianName: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _guardianName.ContainsKey(key) Then Return _guardianName.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianName: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _guardianName.ContainsKey(key) Then _guardianName.Add(key, value) Else _guardianName(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Phone text is stored as given; no format check is applied on set.
    ''' </summary>
    Public Shared Property GuardianPhone(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianPhone: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _guardianPhone.ContainsKey(key) Then Return _guardianPhone.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianPhone: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _guardianPhone.ContainsKey(key) Then _guardianPhone.Add(key, value) Else _guardianPhone(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Email text is stored as given, with no validation.
    ''' </summary>
    Public Shared Property GuardianEmail(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianEmail: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _guardianEmail.ContainsKey(key) Then Return _guardianEmail.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GuardianEmail: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _guardianEmail.ContainsKey(key) Then _guardianEmail.Add(key, value) Else _guardianEmail(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The groom fields mirror the guardian fields: three dictionaries keyed alike by Comp.Key(u,
    ''' y).
    ''' </summary>
    Public Shared Property GroomName(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomName: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _groomName.ContainsKey(key) Then Return _groomName.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomName: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _groomName.ContainsKey(key) Then _groomName.Add(key, value) Else _groomName(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned verbatim, the same as the other groom fields.
    ''' </summary>
    Public Shared Property GroomPhone(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomPhone: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _groomPhone.ContainsKey(key) Then Return _groomPhone.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomPhone: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _groomPhone.ContainsKey(key) Then _groomPhone.Add(key, value) Else _groomPhone(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned verbatim, the same as the other groom fields.
    ''' </summary>
    Public Shared Property GroomEmail(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomEmail: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _groomEmail.ContainsKey(key) Then Return _groomEmail.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("GroomEmail: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _groomEmail.ContainsKey(key) Then _groomEmail.Add(key, value) Else _groomEmail(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The arena party name and club are kept in parallel dictionaries under the same composite
    ''' key.
    ''' </summary>
    Public Shared Property ArenaPartyName(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("ArenaPartyName: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _arenaPartyName.ContainsKey(key) Then Return _arenaPartyName.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("ArenaPartyName: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _arenaPartyName.ContainsKey(key) Then _arenaPartyName.Add(key, value) Else _arenaPartyName(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with ArenaPartyName through the shared key Comp.Key(u, y).
    ''' </summary>
    Public Shared Property ArenaPartyClub(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("ArenaPartyClub: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _arenaPartyClub.ContainsKey(key) Then Return _arenaPartyClub.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("ArenaPartyClub: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _arenaPartyClub.ContainsKey(key) Then _arenaPartyClub.Add(key, value) Else _arenaPartyClub(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The AssRef fields (name, club, level, age) follow the same parallel-dictionary layout as the
    ''' guardian and groom fields.
    ''' </summary>
    Public Shared Property AssRefName(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefName: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _assRefName.ContainsKey(key) Then Return _assRefName.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefName: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _assRefName.ContainsKey(key) Then _assRefName.Add(key, value) Else _assRefName(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Same get/set pattern; the value is stored under Comp.Key(u, y).
    ''' </summary>
    Public Shared Property AssRefClub(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefClub: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _assRefClub.ContainsKey(key) Then Return _assRefClub.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefClub: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _assRefClub.ContainsKey(key) Then _assRefClub.Add(key, value) Else _assRefClub(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The test-mode messages in this property use the label AssRefGrade, so a message box naming
    ''' that label comes from this property.
    ''' </summary>
    Public Shared Property AssRefLevel(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefGrade: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _assRefLevel.ContainsKey(key) Then Return _assRefLevel.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefGrade: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _assRefLevel.ContainsKey(key) Then _assRefLevel.Add(key, value) Else _assRefLevel(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The age is stored as text, and no numeric check is made on set.
    ''' </summary>
    Public Shared Property AssRefAge(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefAge: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _assRefAge.ContainsKey(key) Then Return _assRefAge.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AssRefAge: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _assRefAge.ContainsKey(key) Then _assRefAge.Add(key, value) Else _assRefAge(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Indexed by unit only, so all riders and ponies of a unit share this one value.
    ''' </summary>
    Public Shared Property AddInfo(ByVal u As String) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AddInfo: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            ' The unit id itself is the key. Because no Comp.Key call is made, a Nothing unit id
            ' in the setter reaches Dictionary.ContainsKey, which throws ArgumentNullException.
            Dim key As String = u
            If _addInfo.ContainsKey(key) Then Return _addInfo.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("AddInfo: UnitID is NOT prefixed with a 'u'")
            Dim key As String = u
            If Not _addInfo.ContainsKey(key) Then _addInfo.Add(key, value) Else _addInfo(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The start number is kept as text per unit and index; leading zeros or letters are preserved
    ''' exactly as set.
    ''' </summary>
    Public Shared Property RiderStartNumber(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderStartNumber: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _riderStartNumber.ContainsKey(key) Then Return _riderStartNumber.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderStartNumber: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _riderStartNumber.ContainsKey(key) Then _riderStartNumber.Add(key, value) Else _riderStartNumber(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Nationality is kept per index, so riders of one unit may each hold a different value.
    ''' </summary>
    Public Shared Property Nationality(ByVal u As String, y As Integer) As String
        Get
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("Nationality: UnitID is NOT prefixed with a 'u'")
            If u = Nothing Or u = "" Then Return ""
            Dim key As String = M3b.Comp.Key(u, y)
            If _nationality.ContainsKey(key) Then Return _nationality.Item(key)
            Return ""
        End Get
        Set(ByVal value As String)
            If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("Nationality: UnitID is NOT prefixed with a 'u'")
            Dim key As String = M3b.Comp.Key(u, y)
            If Not _nationality.ContainsKey(key) Then _nationality.Add(key, value) Else _nationality(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the three coordinates into a unit id with OssDraw, then looks up that unit's riding
    ''' colour. Whatever OssDraw returns, including an empty id, is passed on unchanged.
    ''' </summary>
    Public Shared Function OssRidingColor(s As Integer, h As Integer, l As Integer) As String
        Dim unit As String = OssDraw(s, h, l)
        Return RidingColor(unit)
    End Function

    ''' <summary>
    ''' Same two-step lookup as OssRidingColor: the unit comes from OssDraw, and the result from
    ''' TrainerName for that unit.
    ''' </summary>
    Public Shared Function OssTrainerName(s As Integer, h As Integer, l As Integer) As String
        Dim unit As String = OssDraw(s, h, l)
        Return TrainerName(unit)
    End Function

    ''' <summary>
    ''' Unlike the colour and trainer helpers, this one also forwards the index y, so it names one
    ''' rider of the drawn unit.
    ''' </summary>
    Public Shared Function OssRiderName(s As Integer, h As Integer, l As Integer, y As Integer) As String
        Dim unit As String = OssDraw(s, h, l)
        Return RiderName(unit, y)
    End Function

    ''' <summary>
    ''' Resolves the drawn unit and returns the pony name for index y of that unit.
    ''' </summary>
    Public Shared Function OssPonyName(s As Integer, h As Integer, l As Integer, y As Integer) As String
        Dim unit As String = OssDraw(s, h, l)
        Return PonyName(unit, y)
    End Function

    ''' <summary>
    ''' Searches _unitName by value rather than by key, so the cost grows with the number of units,
    ''' and a duplicated name returns the id of the first match in enumeration order.
    ''' </summary>
    Public Shared Function UnitIdFromUnitName(unitName As String) As String
        ' A null or empty name returns Nothing without searching.
        If String.IsNullOrEmpty(unitName) Then Return Nothing
        Dim pair As KeyValuePair(Of String, String) = _unitName.FirstOrDefault(Function(p) p.Value = unitName)
        ' With no match, FirstOrDefault returns a default KeyValuePair, whose Key is Nothing, so
        ' an unknown name also yields Nothing.
        Return pair.Key
    End Function

    ''' <summary>
    ''' base selects the numbering of index: 0 for zero-based, 1 for one-based. With _unitID =
    ''' {"u3", "u7", "u9"} and index 2, base 0 returns "u9" and base 1 returns "u7".
    ''' </summary>
    Public Shared Function UnitIdFromIndex(ByVal index As Integer, ByVal base As Byte) As String
        ' An empty list returns Nothing for any index or base. Otherwise an index outside the list
        ' throws ArgumentOutOfRangeException from the List indexer.
        If _unitID.Count = 0 Then Return Nothing
        If base = 0 Then Return _unitID(index)
        If base = 1 Then Return _unitID(index - 1)
        ' Any base other than 0 or 1 shows this message and returns Nothing rather than throwing.
        MsgBox("Internal Error in Function UnitID, base = " & base)
        Return Nothing
    End Function

End Class

End Module
