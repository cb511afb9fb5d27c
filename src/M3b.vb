' Holds per-unit, per-trainer, per-rider and per-pony details for a competition in shared string
' dictionaries, exposed as parameterized properties indexed by a unit ID and, for rider and pony
' data, a rider slot number y. Some unit-level entries are keyed by the raw unit ID and others by
' Key(u), while rider and pony entries use Key(u, y). When _type is "Ind", the setters for name,
' club, phone and email copy values between the unit entry and a rider slot, so either side can
' read them back. Getters return an empty string for a null or empty unit ID, and each dictionary
' must be assigned before its property is used.
Imports System.Data.OleDb
Imports System.Security
Imports GemBox.Spreadsheet
Imports ZalvaRel.M13
Imports ZalvaRel.M12
Imports ZalvaRel.M31
Partial Public Module M3b
    Partial Public NotInheritable Class Comp
        ''' <summary>
        ''' Competition mode. Only the value "Ind" is tested here, and it turns on copying between
        ''' unit fields and rider slots in the name, club, phone and email setters. Any other value,
        ''' including Nothing, keeps unit and rider data independent.
        ''' </summary>
        Private Shared _type As String

#Region "Unit Info"
        ' UnitName stores the team name.
        Private Shared _unitName As Dictionary(Of String, String)
        ' Displayed above the unit level compitition result table.
        Public Shared Property UnitName(ByVal u As String) As String
            Get
                ' Test-mode check: when tpAutoTest is set, a purely numeric ID such as "12" pops a
                ' message because IDs are expected with a leading 'u', as in "u12". Execution
                ' continues after the message either way.
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitName: UnitID is NOT prefixed with a 'u'")
                ' Visual Basic's = on strings treats Nothing and "" as equal, so a null or empty
                ' ID returns "" here. This also keeps a null key away from ContainsKey, which
                ' would throw ArgumentNullException.
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = u
                ' A unit never set reads back as "", so callers cannot tell an unknown unit from
                ' one whose name was stored as empty.
                If _unitName.ContainsKey(k) Then Return _unitName(k)
                Return ""
            End Get
            Set(value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitName: UnitID is NOT prefixed with a 'u'")
                ' Upsert: adds the entry when absent and overwrites it when present, so the last
                ' value written wins. This setter has no empty-ID guard, so a null u reaches
                ' ContainsKey and throws ArgumentNullException.
                Dim k As String = u
                If Not _unitName.ContainsKey(k) Then
                    _unitName.Add(k, value)
                Else
                    _unitName(k) = value
                End If
                ' In individual mode the name is also copied into rider slot 1. For example,
                ' UnitName("u7") = "Smith" stores "Smith" under "u7" in _unitName and under
                ' Key("u7", 1) in _riderName, and RiderName("u7", 1) then reads "Smith".
                If _type = "Ind" Then
                    ' The dictionary is written directly here. Going through the RiderName setter
                    ' would also run its own Ind copy back into _unitName under Key(u).
                    Dim rk As String = Key(u, 1)
                    If Not _riderName.ContainsKey(rk) Then
                        _riderName.Add(rk, value)
                    Else
                        _riderName(rk) = value
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Keyed by the raw unit ID, like _unitName. Unlike name, club, phone and email, the colour
        ''' is never copied to a rider slot in individual mode.
        ''' </summary>
        Private Shared _ridingColor As Dictionary(Of String, String)
        ' This value is stored in Riders table as RidingColor.  But here it stores the teams hat color.
        Public Shared Property RidingColor(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RidingColor: UnitID is NOT prefixed with a 'u'")
                ' Upsert with no empty-value filter, so a null or empty colour is stored and later
                ' returned as given.
                Dim k As String = u
                If Not _ridingColor.ContainsKey(k) Then
                    _ridingColor.Add(k, value)
                Else
                    _ridingColor(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RidingColor: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = u
                If _ridingColor.ContainsKey(k) Then Return _ridingColor(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Keyed by the raw unit ID. In individual mode the UnitClub and RiderClub setters copy
        ''' values between this dictionary and _riderClub.
        ''' </summary>
        Private Shared _unitClub As Dictionary(Of String, String)
        ' displayed above the unit level result table.
        Public Shared Property UnitClub(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitClub: UnitID is NOT prefixed with a 'u'")
                Dim k As String = u
                If Not _unitClub.ContainsKey(k) Then
                    _unitClub.Add(k, value)
                Else
                    _unitClub(k) = value
                End If
                ' Copies the club into rider slot 1 under Key(u, 1). RiderClub does the reverse,
                ' copying into _unitClub under Key(u).
                If _type = "Ind" Then
                    Dim rk As String = Key(u, 1)
                    If Not _riderClub.ContainsKey(rk) Then
                        _riderClub.Add(rk, value)
                    Else
                        _riderClub(rk) = value
                    End If
                End If
            End Set
            Get
                ' Because = treats Nothing and "" as equal, a null ID and an empty ID both return
                ' Nothing from this getter. The other unit getters return "" in that case.
                If u = Nothing Then Return Nothing
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitClub: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = u
                If _unitClub.ContainsKey(k) Then Return _unitClub(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Keyed through Key(u) rather than the raw ID. A read here, in UnitEmail or in the trainer
        ''' properties finds a stored entry only when Key gives the same string for the same unit on
        ''' both the set and the get.
        ''' </summary>
        Private Shared _unitPhone As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property UnitPhone(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitPhone: UnitID is NOT prefixed with a 'u'")
                ' Uses the same key derivation as the getter, so a later read with the same u
                ' finds this entry.
                Dim k As String = Key(u)
                If Not _unitPhone.ContainsKey(k) Then
                    _unitPhone.Add(k, value)
                Else
                    _unitPhone(k) = value
                End If
                ' Individual mode copies the phone to rider slot 1, and RiderPhone copies into
                ' this dictionary under Key(u). After either setter runs, the unit phone holds the
                ' value just written.
                If _type = "Ind" Then
                    k = Key(u, 1)
                    If Not _riderPhone.ContainsKey(k) Then
                        _riderPhone.Add(k, value)
                    Else
                        _riderPhone(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitPhone: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _unitPhone.ContainsKey(k) Then Return _unitPhone(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Uses the same Key(u) keying and Ind copying as UnitPhone, with _riderEmail as the
        ''' rider-side counterpart.
        ''' </summary>
        Private Shared _unitEmail As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property UnitEmail(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitEmail: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _unitEmail.ContainsKey(k) Then
                    _unitEmail.Add(k, value)
                Else
                    _unitEmail(k) = value
                End If
                ' The email goes to slot 1 only. Other rider slots keep their own emails.
                If _type = "Ind" Then
                    k = Key(u, 1)
                    If Not _riderEmail.ContainsKey(k) Then
                        _riderEmail.Add(k, value)
                    Else
                        _riderEmail(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("UnitEmail: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _unitEmail.ContainsKey(k) Then Return _unitEmail(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Trainer dictionaries are keyed by Key(u) and never copied to riders. Their setters share
        ''' one rule: an entry is created only by a non-empty value, and once it exists it is
        ''' overwritten by any value.
        ''' </summary>
        Private Shared _trainerName As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerName(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerName: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerName.ContainsKey(k) Then
                    ' When the unit has no entry yet, a null or empty name is dropped rather than
                    ' stored (value = Nothing is also true for ""), so the getter keeps returning
                    ' "". An existing entry, however, is overwritten even by an empty value.
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerName.Add(k, value)
                Else
                    _trainerName(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerName: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerName.ContainsKey(k) Then Return _trainerName(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Follows the same skip-empty-on-first-write rule as TrainerName. The first non-empty club
        ''' creates the entry, and later writes overwrite it unconditionally.
        ''' </summary>
        Private Shared _trainerClub As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerClub(ByVal u As String) As String
            Set(ByVal value As String)
                ' quick fix to eliminate null club
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerClub: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerClub.ContainsKey(k) Then
                    ' An empty first write is dropped, so a unit whose trainer club was only ever
                    ' set to "" has no entry and reads back "".
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerClub.Add(k, value)
                Else
                    _trainerClub(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerClub: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerClub.ContainsKey(k) Then Return _trainerClub(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' An entry for a unit appears only once a non-empty licence has been written for it.
        ''' </summary>
        Private Shared _trainerLicence As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerLicence(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerLicence: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerLicence.ContainsKey(k) Then
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerLicence.Add(k, value)
                Else
                    _trainerLicence(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerLicence: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerLicence.ContainsKey(k) Then Return _trainerLicence(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' The age is kept as text. The setter follows the trainer skip-empty rule, but the getter
        ''' returns a different value than its neighbours for an unknown unit.
        ''' </summary>
        Private Shared _trainerAge As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerAge(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerAge: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerAge.ContainsKey(k) Then
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerAge.Add(k, value)
                Else
                    _trainerAge(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerAge: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerAge.ContainsKey(k) Then Return _trainerAge(k)
                ' An unset trainer age yields Nothing, while a null or empty u yields "". Because
                ' Visual Basic's = treats both as empty, a comparison with "" matches either
                ' result.
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Keyed by Key(u) only. Unlike UnitPhone, nothing is copied to a rider slot, even in
        ''' individual mode.
        ''' </summary>
        Private Shared _trainerPhone As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerPhone(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerPhone: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerPhone.ContainsKey(k) Then
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerPhone.Add(k, value)
                Else
                    _trainerPhone(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerPhone: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerPhone.ContainsKey(k) Then Return _trainerPhone(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' As with the other trainer fields, a first write of "" or Nothing leaves the unit absent,
        ''' and reads then return "".
        ''' </summary>
        Private Shared _trainerEmail As Dictionary(Of String, String)
        ' Stored in the UnitMedia table
        Public Shared Property TrainerEmail(ByVal u As String) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerEmail: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u)
                If Not _trainerEmail.ContainsKey(k) Then
                    If value Is Nothing OrElse value = Nothing Then Exit Property
                    _trainerEmail.Add(k, value)
                Else
                    _trainerEmail(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("TrainerEmail: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u)
                If _trainerEmail.ContainsKey(k) Then Return _trainerEmail(k)
                Return ""
            End Get
        End Property
#End Region
#Region "Rider Info"
        ''' <summary>
        ''' Rider entries are keyed by Key(u, y), where y selects the rider within the unit. In
        ''' individual mode, slot 1 is the one UnitName writes to.
        ''' </summary>
        Private Shared _riderName As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderName.
        Public Shared Property RiderName(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderName: UnitID is NOT prefixed with a 'u'")
                ' The same (u, y) pair must be used on set and get. Slot 1 and slot 2 of one unit
                ' are separate entries.
                Dim k As String = Key(u, y)
                If Not _riderName.ContainsKey(k) Then
                    _riderName.Add(k, value)
                Else
                    _riderName(k) = value
                End If
                ' In individual mode the name is copied to the unit under Key(u) whatever y is, so
                ' setting slot 2 also replaces the unit name. This copy is stored under Key(u),
                ' whereas the UnitName getter looks up the raw u.
                If _type = "Ind" Then
                    k = Key(u)
                    If Not _unitName.ContainsKey(k) Then
                        _unitName.Add(k, value)
                    Else
                        _unitName(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderName: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderName.ContainsKey(k) Then Return _riderName(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Uses the same per-slot keying as _riderName. In individual mode this setter and
        ''' UnitClub's copy values between the two dictionaries.
        ''' </summary>
        Private Shared _riderClub As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderClub.
        Public Shared Property RiderClub(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderClub: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderClub.ContainsKey(k) Then
                    _riderClub.Add(k, value)
                Else
                    _riderClub(k) = value
                End If
                ' Copies the club to _unitClub under Key(u) for any y, matching UnitClub's copy
                ' into slot 1.
                If _type = "Ind" Then
                    k = Key(u)
                    If Not _unitClub.ContainsKey(k) Then
                        _unitClub.Add(k, value)
                    Else
                        _unitClub(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderClub: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderClub.ContainsKey(k) Then Return _riderClub(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' The licence is stored per rider slot only and is never copied to the unit, whatever
        ''' _type is.
        ''' </summary>
        Private Shared _riderLicence As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderLicence.
        Public Shared Property RiderLicence(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderLicence: UnitID is NOT prefixed with a 'u'")
                ' Upsert with no empty-value filter, unlike the trainer setters, so "" or Nothing
                ' is stored as given.
                Dim k As String = Key(u, y)
                If Not _riderLicence.ContainsKey(k) Then
                    _riderLicence.Add(k, value)
                Else
                    _riderLicence(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderLicence: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderLicence.ContainsKey(k) Then Return _riderLicence(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' The age is kept as text per rider slot and is never copied to the unit.
        ''' </summary>
        Private Shared _riderAge As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderAge.
        Public Shared Property RiderAge(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderAge: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderAge.ContainsKey(k) Then
                    _riderAge.Add(k, value)
                Else
                    _riderAge(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderAge: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderAge.ContainsKey(k) Then Return _riderAge(k)
                ' Like TrainerAge, an unset slot returns Nothing rather than "", while a null or
                ' empty u still returns "".
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Phone per rider slot. In individual mode this setter and UnitPhone's copy values between
        ''' this dictionary and _unitPhone.
        ''' </summary>
        Private Shared _riderPhone As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderPhone.
        Public Shared Property RiderPhone(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderPhone: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderPhone.ContainsKey(k) Then
                    _riderPhone.Add(k, value)
                Else
                    _riderPhone(k) = value
                End If
                ' Writes the unit phone under Key(u) for any y, so the last rider phone set in
                ' individual mode becomes the unit phone. For example, RiderPhone("u3", 2) = "555"
                ' makes UnitPhone("u3") read "555", while RiderPhone("u3", 1) keeps its own value.
                If _type = "Ind" Then
                    k = Key(u)
                    If Not _unitPhone.ContainsKey(k) Then
                        _unitPhone.Add(k, value)
                    Else
                        _unitPhone(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderPhone: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderPhone.ContainsKey(k) Then Return _riderPhone(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Email per rider slot, with the same individual-mode copying as RiderPhone.
        ''' </summary>
        Private Shared _riderEmail As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderEmail.
        Public Shared Property RiderEmail(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderEmail: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderEmail.ContainsKey(k) Then
                    _riderEmail.Add(k, value)
                Else
                    _riderEmail(k) = value
                End If
                ' Copies the email into _unitEmail under Key(u) for any slot, just as RiderPhone
                ' does for the phone.
                If _type = "Ind" Then
                    k = Key(u)
                    If Not _unitEmail.ContainsKey(k) Then
                        _unitEmail.Add(k, value)
                    Else
                        _unitEmail(k) = value
                    End If
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderEmail: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderEmail.ContainsKey(k) Then Return _riderEmail(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Height is stored as text per rider slot, is never copied, and reads back as "" when
        ''' unset.
        ''' </summary>
        Private Shared _riderHeight As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderHeight.
        Public Shared Property RiderHeight(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderHeight: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderHeight.ContainsKey(k) Then
                    _riderHeight.Add(k, value)
                Else
                    _riderHeight(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderHeight: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderHeight.ContainsKey(k) Then Return _riderHeight(k)
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Weight follows the same per-slot, text-only, no-copy pattern as RiderHeight.
        ''' </summary>
        Private Shared _riderWeight As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table RiderWeight.
        Public Shared Property RiderWeight(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderWeight: UnitID is NOT prefixed with a 'u'")
                Dim k As String = Key(u, y)
                If Not _riderWeight.ContainsKey(k) Then
                    _riderWeight.Add(k, value)
                Else
                    _riderWeight(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("RiderWeight: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                If _riderWeight.ContainsKey(k) Then Return _riderWeight(k)
                Return ""
            End Get
        End Property
#End Region
#Region "Pony Info"
        ''' <summary>
        ''' The pony name is keyed per rider slot with Key(u, y), so each rider of a unit has its
        ''' own pony entry. It has no unit-level counterpart and is never copied.
        ''' </summary>
        Private Shared _ponyName As Dictionary(Of String, String)
        ' Displayed above the rider level result table.  Also displayed in the Riders table PonyName.
        Public Shared Property PonyName(ByVal u As String, ByVal y As Integer) As String
            Set(ByVal value As String)
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyName: UnitID is NOT prefixed with a 'u'")
                ' Upsert: a repeated write for the same unit and slot replaces the earlier pony
                ' name.
                Dim k As String = Key(u, y)
                If Not _ponyName.ContainsKey(k) Then
                    _ponyName.Add(k, value)
                Else
                    _ponyName(k) = value
                End If
            End Set
            Get
                If tpAutoTest AndAlso IsNumeric(u) Then MsgBox("PonyName: UnitID is NOT prefixed with a 'u'")
                If u = Nothing Or u = "" Then Return ""
                Dim k As String = Key(u, y)
                ' An unset slot reads as "", the same result as a null or empty unit ID.
                If _ponyName.ContainsKey(k) Then Return _ponyName(k)
                Return ""
            End Get
        End Property
#End Region
    End Class
End Module
