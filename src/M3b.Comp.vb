Partial Public Module M3b

    Partial Public NotInheritable Class Comp

        ''' <summary>
        ''' Joins the parts with ".", e.g. Key(12, 4, 1) gives "12.4.1". A single unit id gives the
        ''' id itself.
        ''' </summary>
        Public Shared Function Key(ParamArray parts() As Object) As String
            ' parts is an Object array, so each part becomes text through its own ToString, and
            ' numbers and unit ids mix freely: Key("u7", 2, 3) gives "u7.2.3". The dot keeps
            ' Key(1, 23), which is "1.23", apart from Key(12, 3), which is "12.3". Getters,
            ' setters and the keys stored in the file must list the parts in the same order,
            ' because a reordered key is just a different string and reads back as the default.
            Return String.Join(".", parts)
        End Function

        ''' <summary>
        ''' The value stored under k, or dflt when k is missing. Nothing is added.
        ''' </summary>
        Private Shared Function Lookup(Of T)(ByVal d As Dictionary(Of String, T), ByVal k As String, ByVal dflt As T) As T
            ' The check comes first because the Dictionary indexer throws KeyNotFoundException on
            ' a missing key. With it, every property getter below turns an unset slot into its
            ' default: 0, "", False, NotOpenedYet, Color.Empty or the default Date. If d itself is
            ' still Nothing, ContainsKey throws NullReferenceException, so each dictionary needs
            ' an instance before its first read.
            If d.ContainsKey(k) Then Return d(k)
            Return dflt
        End Function

        ''' <summary>
        ''' d is ByRef because the sub replaces the caller's field with a new dictionary. Passed
        ''' ByVal, only the local copy would change, and the field would keep every old entry.
        ''' Replacing the dictionary instead of calling Clear also means that one handed out earlier
        ''' by an AllX function keeps its entries and no longer affects Comp.
        ''' </summary>
        Private Shared Sub Renew(Of T)(ByRef d As Dictionary(Of String, T))
            d = New Dictionary(Of String, T)
        End Sub

#Region "Form flags"
        ''' <summary>
        ''' Keyed by Key(FormIndex), e.g. "3" for form 3. This dictionary and the next are created
        ''' by their initializers, and none of the ClearComp460_FormN subs renews them, so the form
        ''' flags outlive a clear of the form data.
        ''' </summary>
        Private Shared _formIsSaved As New Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Keyed by Key(slot, FormIndex) with slot first: slot 1 of form 3 is "1.3", and the
        ''' "FormHasMandentoryData" label reader stores its key in that same form.
        ''' </summary>
        Private Shared _formHasMandentoryData As New Dictionary(Of String, Boolean)

        ''' <summary>
        ''' A form index that was never set reads as False. The setter adds the key or overwrites
        ''' it, so setting the same form twice keeps the last value.
        ''' </summary>
        Public Shared Property FormIsSaved(ByVal FormIndex As Integer) As Boolean
            Get
                Return Lookup(_formIsSaved, Key(FormIndex), False)
            End Get
            Set(ByVal FormSaveStatus As Boolean)
                _formIsSaved(Key(FormIndex)) = FormSaveStatus
            End Set
        End Property

        Public Shared Property FormHasMandentoryData(ByVal slot As Integer, ByVal FormIndex As Integer) As Boolean
            Get
                Return Lookup(_formHasMandentoryData, Key(slot, FormIndex), False)
            End Get
            Set(ByVal value As Boolean)
                _formHasMandentoryData(Key(slot, FormIndex)) = value
            End Set
        End Property
#End Region

#Region "Form 1"
        ' Each auto-implemented property keeps its value in the field _<name> that SaveComp460x writes.
        Public Shared Property ID As String
        Public Shared Property Name As String
        Public Shared Property Location As String
        Public Shared Property Duration As String
        Public Shared Property OneDayComp As Boolean
        ''' <summary>
        ''' Session counts read with CInt from the labels of the same names. NumFinals also supplies
        ''' NumTrials below.
        ''' </summary>
        Public Shared Property NumSessions As Integer
        Public Shared Property NumSemiFinals As Integer
        Public Shared Property NumFinals As Integer
        Public Shared Property UseMultiLguPrints As Boolean
        ''' <summary>
        ''' Both dates are read back with Date.Parse, which follows the current culture, so a date
        ''' text written under another culture can throw FormatException or read with day and month
        ''' swapped. After ClearComp460_Form1 both hold the default Date, midnight of 1 January of
        ''' year 1.
        ''' </summary>
        Public Shared Property StartDate As Date
        Public Shared Property EndDate As Date
        Public Shared Property UpperLeftLogo As String
        Public Shared Property UpperRightLogo As String
        Public Shared Property HostName As String
        Public Shared Property EventLevel As String
        Public Shared Property ClassLevel As String
        ''' <summary>
        ''' Filled by the "AgeGroup" label reader and set back to Nothing by ClearComp460_Form1.
        ''' </summary>
        Private Shared _ageGroup As String

        ''' <summary>
        ''' "Ind", "Pair" or "Team".
        ''' </summary>
        Public Shared Property Type As String
            Get
                ' NumRidersInUnit switches on this same _type field, so any value other than the
                ' exact texts "Ind", "Pair" or "Team" makes that function return 0.
                Return _type
            End Get
            Set(ByVal value As String)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' The number of final runs, counted back from the last session.
        ''' </summary>
        Public Shared ReadOnly Property NumTrials As Integer
            Get
                ' Reads _numFinals, the field behind NumFinals, so it always returns the same
                ' number as NumFinals and changes only when NumFinals or the "NumFinals" label
                ' reader sets it.
                Return _numFinals
            End Get
        End Property

        ''' <summary>
        ''' Assigns the backing fields directly and leaves the form flags and the other forms' data
        ''' alone. Strings go to Nothing, counts to 0, flags to False and both dates to the default
        ''' Date.
        ''' </summary>
        Public Shared Sub ClearComp460_Form1()
            _id = Nothing : _name = Nothing : _location = Nothing : _duration = Nothing
            _oneDayComp = False : _type = Nothing
            _numSessions = 0 : _numSemiFinals = 0 : _numFinals = 0
            _useMultiLguPrints = False : _startDate = Nothing : _endDate = Nothing
            _upperLeftLogo = Nothing : _upperRightLogo = Nothing
            _hostName = Nothing : _eventLevel = Nothing : _classLevel = Nothing : _ageGroup = Nothing
        End Sub
#End Region

#Region "Form 2"
        Public Shared Property SpecifyRacesIndividualy As Boolean
        Public Shared Property MaxNumRaces As Integer
        Public Shared Property RaceType As String
        Public Shared Property NumTBRaces As Integer
        Public Shared Property UseSwapRacesInEvenHeats As Boolean
        ''' <summary>
        ''' Keyed by session, e.g. "2". This field and the four below are declared without an
        ''' instance, and ClearComp460_Form2 gives each one a dictionary through Renew. While a
        ''' field is still Nothing, its getter throws NullReferenceException from Lookup, and its
        ''' setter and label reader throw from the indexer.
        ''' </summary>
        Private Shared _numRaces As Dictionary(Of String, Integer)
        ''' <summary>
        ''' _raceName is keyed by Key(s, r), so race 3 of session 2 is "2.3". _tB_Race is keyed by
        ''' race number alone, so a tie-break race name applies to that race number in every
        ''' session.
        ''' </summary>
        Private Shared _raceName, _tB_Race As Dictionary(Of String, String)
        ''' <summary>
        ''' _afinalOnly uses Key(s, r) like _raceName, and _swapRacesInThisSession uses the session
        ''' alone.
        ''' </summary>
        Private Shared _afinalOnly, _swapRacesInThisSession As Dictionary(Of String, Boolean)

        Public Shared Property NumRaces(ByVal s As Integer) As Integer
            Get
                ' 0 for a session never set, so a loop from 1 To NumRaces(s) runs no times for it.
                Return Lookup(_numRaces, Key(s), 0)
            End Get
            Set(ByVal value As Integer)
                _numRaces(Key(s)) = value
            End Set
        End Property

        Public Shared Property RaceName(ByVal s As Integer, ByVal r As Integer) As String
            Get
                Return Lookup(_raceName, Key(s, r), "")
            End Get
            Set(ByVal value As String)
                _raceName(Key(s, r)) = value
            End Set
        End Property

        Public Shared Property AfinalOnly(ByVal s As Integer, ByVal r As Integer) As Boolean
            Get
                Return Lookup(_afinalOnly, Key(s, r), False)
            End Get
            Set(ByVal value As Boolean)
                _afinalOnly(Key(s, r)) = value
            End Set
        End Property

        Public Shared Property TB_Race(ByVal r As Integer) As String
            Get
                Return Lookup(_tB_Race, Key(r), "")
            End Get
            Set(ByVal value As String)
                _tB_Race(Key(r)) = value
            End Set
        End Property

        Public Shared Property SwapRacesInThisSession(ByVal s As Integer) As Boolean
            Get
                Return Lookup(_swapRacesInThisSession, Key(s), False)
            End Get
            Set(ByVal value As Boolean)
                _swapRacesInThisSession(Key(s)) = value
            End Set
        End Property

        ''' <summary>
        ''' Resets Form 2. The three scalar settings and the two flags get their defaults, and the
        ''' five dictionaries are replaced with empty ones, so every race setting reads as its
        ''' default afterwards.
        ''' </summary>
        Public Shared Sub ClearComp460_Form2()
            _specifyRacesIndividualy = False : _maxNumRaces = 0 : _raceType = Nothing
            _numTBRaces = 0 : _useSwapRacesInEvenHeats = False
            Renew(_numRaces) : Renew(_raceName) : Renew(_afinalOnly) : Renew(_tB_Race) : Renew(_swapRacesInThisSession)
        End Sub
#End Region

#Region "Form 3"
        ''' <summary>
        ''' Kept beside _unitID so that NextFreeUnitID stays above the id added last, even after
        ''' that unit has been removed from the list. It is Nothing after ClearComp460_Form3.
        ''' </summary>
        Private Shared _lastAddedUnitID As String
        ''' <summary>
        ''' Set by the "LastAddedRiderStartNumber" label reader and reset to 0 by
        ''' ClearComp460_Form3.
        ''' </summary>
        Private Shared _lastAddedRiderStartNumber As Integer
        Private Shared _useRiderStartNumbers As Boolean
        ''' <summary>
        ''' Filled by the "F3BulkReadConfig" label reader, each entry under the key taken from the
        ''' file, and renewed by ClearComp460_Form3.
        ''' </summary>
        Private Shared _f3BulkReadConfig As Dictionary(Of String, String)
        ''' <summary>
        ''' Read from the "Layout" label with [Enum].Parse, which is case-sensitive here and throws
        ''' ArgumentException for a name that is not a LayoutForm3 member. ClearComp460_Form3 sets
        ''' it to LayoutForm3.Default.
        ''' </summary>
        Public Shared Property Layout3 As LayoutForm3
        Public Shared Property UseF3TrainerPanel As Boolean
        ''' <summary>
        ''' The file labels for these panel flags carry a "UseF3" prefix, and one has a different
        ''' name. "UseF3Guardian" sets UseF3ParentPanel, and "UseF3Groom", "UseF3ArenaParty",
        ''' "UseF3AssRef", "UseF3NationalFlags" and "UseF3AddInfo" set the flags below it.
        ''' </summary>
        Public Shared Property UseF3ParentPanel As Boolean
        Public Shared Property UseGroom As Boolean
        Public Shared Property UseArenaParty As Boolean
        Public Shared Property UseAssRef As Boolean
        Public Shared Property UseNationalFlags As Boolean
        Public Shared Property UseAddInfo As Boolean

        ''' <summary>
        ''' One above the highest number among the unit ids and the last added id, so the id of a
        ''' removed unit is not given again. Every id must be "u" followed by digits.
        ''' </summary>
        Public Shared Function NextFreeUnitID() As String
            Dim highUnit As Integer = 0
            ' Substring(1) drops the leading "u" and CInt converts the rest, so an id whose rest
            ' is not numeric throws InvalidCastException. In Visual Basic a Nothing string
            ' compares equal to "", so this check also skips the field after ClearComp460_Form3.
            If _lastAddedUnitID <> "" Then highUnit = CInt(_lastAddedUnitID.Substring(1))
            ' Example: with "u12" added last and ids "u3" and "u7" left in the list, highUnit is
            ' 12. With ids "u3" and "u15" it is 15. With no last id and an empty list, highUnit
            ' stays 0.
            For Each u As String In _unitID
                If highUnit < CInt(u.Substring(1)) Then highUnit = CInt(u.Substring(1))
            Next
            ' The & operator turns the number into text, so 12 gives "u13" and the empty case
            ' gives "u1". Gaps are not refilled: ids "u1" and "u5" give "u6", never "u2".
            Return "u" & (highUnit + 1)
        End Function

        ''' <summary>
        ''' A duplicate id leaves the list unchanged, shows a message and returns False.
        ''' </summary>
        Public Shared Function AddNewUniqueUnitID(ByVal newID As String) As Boolean
            ' This runs only when tpAutoTest is set, and IsNumeric catches an id such as "12" that
            ' has no "u" in front. The message does not stop the id from being added below.
            If tpAutoTest AndAlso IsNumeric(newID) Then MsgBox("AddNewUniqueUnitID: UnitID is NOT prefixed with a 'u'")
            ' List.Contains compares the strings exactly and case-sensitively, so "u3" and "U3"
            ' count as different ids. The check runs before any change, so a rejected id also
            ' leaves _lastAddedUnitID as it was.
            If _unitID.Contains(newID) Then
                MsgBox("AddNewUniqueUnitID(): unitID " & newID & " already exists!")
                Return False
            End If
            ' Appending keeps the list in order of adding. Recording the id in _lastAddedUnitID
            ' keeps NextFreeUnitID above it even if this unit is removed later.
            _unitID.Add(newID)
            _lastAddedUnitID = newID
            Return True
        End Function

        ''' <summary>
        ''' The number of units; the count is also kept in _totNumTPIs, which the file saves.
        ''' </summary>
        Public Shared Function TotNumTPIs() As Integer
            ' Counts whatever _unitID holds, including ids that came from ResetUnitIDs or the
            ' "UnitID" label reader, both of which take ids without the uniqueness check of
            ' AddNewUniqueUnitID. The write keeps the saved field equal to the list size at the
            ' time of the call.
            _totNumTPIs = _unitID.Count
            Return _totNumTPIs
        End Function

        ''' <summary>
        ''' Riders per unit: 1 in "Ind", 2 in "Pair", 5 in "Team" (the trainer is kept apart).
        ''' </summary>
        Public Shared Function NumRidersInUnit() As Integer
            ' After ClearComp460_Form1, _type is Nothing, which matches none of the cases. Any
            ' other text does the same, and both fall through to the 0 below.
            Select Case _type
                Case "Ind" : Return 1
                Case "Pair" : Return 2
                Case "Team" : Return 5
            End Select
            Return 0
        End Function

        Public Shared Function AllUnitIDs() As List(Of String)
            ' Returns the live list, not a copy, so an Add or Remove by the caller changes Comp's
            ' units directly. After ClearComp460_Form3 or ResetUnitIDs, a list taken earlier is
            ' detached and no longer follows the units.
            Return _unitID
        End Function
        Public Shared Sub ResetUnitIDs(ByVal newUnitIDs As List(Of String))
            ' Copies newUnitIDs, so later changes to the caller's list do not reach Comp.
            ' _lastAddedUnitID and _totNumTPIs are left as they were.
            _unitID = New List(Of String)(newUnitIDs)
        End Sub
        Public Shared Function AllUnitNames() As Dictionary(Of String, String)
            ' Returns the live dictionary of unit names. It follows the same detaching rule as
            ' AllUnitIDs.
            Return _unitName
        End Function
        Public Shared Sub ResetUnitNames(ByVal newValues As Dictionary(Of String, String))
            ' Copies newValues into a new dictionary and takes the keys exactly as they are given.
            _unitName = New Dictionary(Of String, String)(newValues)
        End Sub

        Public Shared Sub ClearComp460_Form3()
            ' Leaves _totNumTPIs alone. That count is reset by ClearComp460_Form5 and recomputed
            ' by TotNumTPIs.
            _lastAddedUnitID = Nothing : _lastAddedRiderStartNumber = 0 : _layout3 = LayoutForm3.Default
            _useF3TrainerPanel = False : _useF3ParentPanel = False : _useGroom = False : _useArenaParty = False
            _useAssRef = False : _useNationalFlags = False : _useAddInfo = False : _useRiderStartNumbers = False
            ' _unitID is a List rather than a dictionary, so it is replaced with New instead of
            ' Renew, whose parameter only takes a Dictionary.
            _unitID = New List(Of String)
            ' Every per-unit dictionary is replaced with an empty one: unit and trainer data,
            ' rider, pony, guardian and groom data, and arena party and assistant referee data. No
            ' entry keyed by a former unit id survives the clear.
            Renew(_unitName) : Renew(_ridingColor) : Renew(_unitClub) : Renew(_unitPhone) : Renew(_unitEmail)
            Renew(_trainerName) : Renew(_trainerClub) : Renew(_trainerLicence) : Renew(_trainerAge)
            Renew(_trainerPhone) : Renew(_trainerEmail)
            Renew(_riderStartNumber) : Renew(_riderName) : Renew(_riderClub) : Renew(_riderLicence) : Renew(_riderAge)
            Renew(_riderPhone) : Renew(_riderEmail) : Renew(_riderHeight) : Renew(_riderWeight)
            Renew(_ponyName) : Renew(_ponyLicence) : Renew(_ponyAge) : Renew(_ponyHeight) : Renew(_ponySex) : Renew(_ponyOwner)
            Renew(_guardianName) : Renew(_guardianPhone) : Renew(_guardianEmail)
            Renew(_groomName) : Renew(_groomPhone) : Renew(_groomEmail)
            Renew(_arenaPartyName) : Renew(_arenaPartyClub)
            Renew(_assRefName) : Renew(_assRefClub) : Renew(_assRefLevel) : Renew(_assRefAge)
            Renew(_addInfo) : Renew(_nationality) : Renew(_f3BulkReadConfig)
        End Sub
#End Region

#Region "Form 4"
        Public Shared Property MaxNumLines As Integer
        Public Shared Property DrawMode As String
        ''' <summary>
        ''' Visual Basic names are not case-sensitive, so the field _imgaDrawPartsDone, used by
        ''' ClearComp460_Form4 and the "ImgaDrawPartsDone" reader, is this property's backing field.
        ''' </summary>
        Public Shared Property IMGADrawPartsDone As Integer
        Private Shared _drawNumber As Dictionary(Of String, Integer)
        ''' <summary>
        ''' _draw uses Key(s, h, l). _assistantRefereesType and _arenaPartyType use the session
        ''' alone.
        ''' </summary>
        Private Shared _draw, _assistantRefereesType, _arenaPartyType As Dictionary(Of String, String)

        Public Shared Property NumHeats(ByVal s As Integer) As Integer
            Get
                ' Heats per session, keyed by "s". It is 0 when unset.
                Return Lookup(_numHeats, Key(s), 0)
            End Get
            Set(ByVal value As Integer)
                _numHeats(Key(s)) = value
            End Set
        End Property

        Public Shared Property NumLines(ByVal s As Integer, ByVal h As Integer) As Integer
            Get
                ' Lines per heat, keyed by Key(s, h), e.g. "1.2".
                Return Lookup(_numLines, Key(s, h), 0)
            End Get
            Set(ByVal value As Integer)
                _numLines(Key(s, h)) = value
            End Set
        End Property

        ''' <summary>
        ''' The unit id drawn into line l of heat h.
        ''' </summary>
        Public Shared Property Draw(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' Holds a unit id per line, or "" when the line is empty. Draw and DrawNumber
                ' share the same key, so both values of one line are read with the same s, h and
                ' l.
                Return Lookup(_draw, Key(s, h, l), "")
            End Get
            Set(ByVal value As String)
                _draw(Key(s, h, l)) = value
            End Set
        End Property

        Public Shared Property DrawNumber(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As Integer
            Get
                Return Lookup(_drawNumber, Key(s, h, l), 0)
            End Get
            Set(ByVal value As Integer)
                _drawNumber(Key(s, h, l)) = value
            End Set
        End Property

        Public Shared Property ArenaPartyType(ByVal s As Integer) As String
            Get
                Return Lookup(_arenaPartyType, Key(s), "")
            End Get
            Set(ByVal value As String)
                _arenaPartyType(Key(s)) = value
            End Set
        End Property

        Public Shared Property AssistantRefereesType(ByVal s As Integer) As String
            Get
                Return Lookup(_assistantRefereesType, Key(s), "")
            End Get
            Set(ByVal value As String)
                _assistantRefereesType(Key(s)) = value
            End Set
        End Property

        ''' <summary>
        ''' Resets Form 4. The counts go to 0, DrawMode goes to Nothing, and the six draw and type
        ''' dictionaries become empty ones.
        ''' </summary>
        Public Shared Sub ClearComp460_Form4()
            _maxNumLines = 0 : _drawMode = Nothing : _imgaDrawPartsDone = 0
            Renew(_numHeats) : Renew(_numLines) : Renew(_drawNumber) : Renew(_draw)
            Renew(_assistantRefereesType) : Renew(_arenaPartyType)
        End Sub
#End Region

#Region "Form 5"
        Public Shared Property OssStatus As Integer
        ''' <summary>
        ''' TB1_ and TB2_ are two parallel sets of tie-break data with the same shape. Each set has
        ''' an Exists flag, a status, a group count and the per-group dictionaries declared below.
        ''' </summary>
        Public Shared Property TB1_Exists As Boolean
        ''' <summary>
        ''' The "TB1_Status" and "TB2_Status" label readers pass their text to M4.String2TBS.
        ''' ClearComp460_Form5 assigns Nothing, which for an enum field is its zero value.
        ''' </summary>
        Public Shared Property TB1_Status As TBStatus
        Public Shared Property TB1_NumGroups As Integer
        Public Shared Property TB2_Exists As Boolean
        Public Shared Property TB2_Status As TBStatus
        Public Shared Property TB2_NumGroups As Integer
        Public Shared Property SesPreResCreated As Integer
        Public Shared Property OSSTestMode As Boolean
        Public Shared Property OSSAutoUploadMode As Boolean
        Public Shared Property AssistLiveStream As Boolean
        Public Shared Property SFPopMethod As Integer
        Public Shared Property OSSCountBack As Boolean
        Public Shared Property CFtoFinals As Boolean
        Public Shared Property PosMode As Boolean
        Public Shared Property TotalsOnly As Boolean
        Public Shared Property LowerFinals As Boolean
        Public Shared Property NumUpperFinals As Integer
        Public Shared Property NumLowerFinals As Integer
        Public Shared Property B_FinalNum As Integer
        Public Shared Property OSSTPIIDType As Integer
        Public Shared Property OSSTPICustomIDUsed As Boolean
        Public Shared Property DefaultStartWeekday As String
        Public Shared Property DefaultStartTime As Date
        Public Shared Property DefaultArena As String
        Public Shared Property NumRaceNameOverrides As Integer
        ''' <summary>
        ''' Filled by the "TotNumTPIs" label reader and reset by ClearComp460_Form5. After loading
        ''' it holds the count as saved, until TotNumTPIs() overwrites it with the current size of
        ''' _unitID.
        ''' </summary>
        Private Shared _totNumTPIs As Integer

        ''' <summary>
        ''' _ossNumHeats uses the session, while _osxNumRaces and _ossNumLines use Key(s, h).
        ''' _ossNumRaces is filled by its label reader and renewed by ClearComp460_Form5; race
        ''' counts per heat are read through OsxNumRaces.
        ''' </summary>
        Private Shared _ossNumHeats, _ossNumRaces, _osxNumRaces, _ossNumLines As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Heat and race statuses: _ossHS is keyed by Key(s, h) and _ossRS by Key(s, h, r). Their
        ''' label readers pass the text to M4.String2HS and M4.String2RS.
        ''' </summary>
        Private Shared _ossHS As Dictionary(Of String, HeatStatus)
        Private Shared _ossRS As Dictionary(Of String, RaceStatus)
        ''' <summary>
        ''' _osxAdvancedRacesMode is keyed by session, _ossUsePP by Key(s, h), and _tbeF by heat
        ''' alone.
        ''' </summary>
        Private Shared _osxAdvancedRacesMode, _ossUsePP, _tbeF As Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Results are keyed by unit, not by line. _ossRRE and _ossRRS use Key(unit, s, r) and
        ''' _ossTRRE uses Key(unit, s). _ossRaces uses Key(s, h) and _osxRaces uses Key(s, h, r).
        ''' </summary>
        Private Shared _ossRaces, _osxRaces, _ossRRE, _ossTRRE, _ossRRS As Dictionary(Of String, String)
        ''' <summary>
        ''' _ossPP, _ossTotal, _ossCF, _ossGT and _ossPos hold one value per unit and session under
        ''' Key(unit, s), e.g. "u7.2". _ossTPIName is keyed by tc alone.
        ''' </summary>
        Private Shared _ossPP, _ossTotal, _ossCF, _ossGT, _ossPos, _ossTPIName As Dictionary(Of String, String)
        ''' <summary>
        ''' Tie-break group data. Counts, descriptions, lowest-final starts and processed flags are
        ''' keyed by group g; positions and unit ids are keyed by Key(g, m).
        ''' </summary>
        Private Shared _tb1_NumTPIinGroups, _tb2_NumTPIinGroups As Dictionary(Of String, Integer)
        Private Shared _tb1_Processed, _tb2_Processed As Dictionary(Of String, Boolean)
        Private Shared _tb1_GroupDescription, _tb1_StartLowestFinal, _tb1_Pos, _tb1_UnitID As Dictionary(Of String, String)
        Private Shared _tb2_GroupDescription, _tb2_StartLowestFinal, _tb2_Pos, _tb2_UnitID As Dictionary(Of String, String)
        ''' <summary>
        ''' Keyed by unit id alone, as TBeFPos and TBeFGroup build the key.
        ''' </summary>
        Private Shared _tbeFPos, _tbeFGroup As Dictionary(Of String, String)
        ''' <summary>
        ''' Hat colour data and custom ids are keyed by line number alone, so one entry per line
        ''' number applies to every session and heat.
        ''' </summary>
        Private Shared _ossTPIHatColName, _ossTPIHatColShortCode, _ossTPICustomID As Dictionary(Of String, String)
        Private Shared _ossTPIHatColor As Dictionary(Of String, Drawing.Color)
        ''' <summary>
        ''' Heat schedule, keyed by Key(s, h) like the heat counts.
        ''' </summary>
        Private Shared _heatStartWeekday, _heatArena As Dictionary(Of String, String)
        Private Shared _heatStartTime As Dictionary(Of String, Date)

        Public Shared Property OssNumHeats(ByVal s As Integer) As Integer
            Get
                Return Lookup(_ossNumHeats, Key(s), 0)
            End Get
            Set(ByVal value As Integer)
                _ossNumHeats(Key(s)) = value
            End Set
        End Property

        Public Shared Property OsxNumRaces(ByVal s As Integer, ByVal h As Integer) As Integer
            Get
                Return Lookup(_osxNumRaces, Key(s, h), 0)
            End Get
            Set(ByVal value As Integer)
                _osxNumRaces(Key(s, h)) = value
            End Set
        End Property

        Public Shared Property OssNumLines(ByVal s As Integer, ByVal h As Integer) As Integer
            Get
                Return Lookup(_ossNumLines, Key(s, h), 0)
            End Get
            Set(ByVal value As Integer)
                _ossNumLines(Key(s, h)) = value
            End Set
        End Property

        ''' <summary>
        ''' A heat that was never set reads as NotOpenedYet.
        ''' </summary>
        Public Shared Property OssHS(ByVal s As Integer, ByVal h As Integer) As HeatStatus
            Get
                Return Lookup(_ossHS, Key(s, h), HeatStatus.NotOpenedYet)
            End Get
            Set(ByVal value As HeatStatus)
                _ossHS(Key(s, h)) = value
            End Set
        End Property

        Public Shared Property OssRS(ByVal s As Integer, ByVal h As Integer, ByVal r As Integer) As RaceStatus
            Get
                ' A race never set reads as RaceStatus.NotOpenedYet, which matches the heat
                ' default of OssHS.
                Return Lookup(_ossRS, Key(s, h, r), RaceStatus.NotOpenedYet)
            End Get
            Set(ByVal value As RaceStatus)
                _ossRS(Key(s, h, r)) = value
            End Set
        End Property

        Public Shared Property OssRaces(ByVal s As Integer, ByVal h As Integer) As String
            Get
                ' The races text of a heat, keyed by Key(s, h). OsxRaces holds one text per race
                ' under Key(s, h, r).
                Return Lookup(_ossRaces, Key(s, h), "")
            End Get
            Set(ByVal value As String)
                _ossRaces(Key(s, h)) = value
            End Set
        End Property

        Public Shared Property OsxAdvancedRacesMode(ByVal s As Integer) As Boolean
            Get
                ' Per-session flag. It reads as False when unset.
                Return Lookup(_osxAdvancedRacesMode, Key(s), False)
            End Get
            Set(ByVal value As Boolean)
                _osxAdvancedRacesMode(Key(s)) = value
            End Set
        End Property

        Public Shared Property OsxRaces(ByVal s As Integer, ByVal h As Integer, ByVal r As Integer) As String
            Get
                Return Lookup(_osxRaces, Key(s, h, r), "")
            End Get
            Set(ByVal value As String)
                _osxRaces(Key(s, h, r)) = value
            End Set
        End Property

        ''' <summary>
        ''' The unit id on line l of the score sheet of heat h.
        ''' </summary>
        Public Shared Property OssDraw(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' The score sheet draw, keyed by Key(s, h, l), is what every line-based result
                ' property below reads first to find the unit. Changing a draw entry therefore
                ' changes which unit's results a line shows, while the results themselves stay
                ' under the unit's key.
                Return Lookup(_ossDraw, Key(s, h, l), "")
            End Get
            Set(ByVal value As String)
                _ossDraw(Key(s, h, l)) = value
            End Set
        End Property

        Public Shared Property OssUsePP(ByVal s As Integer, ByVal h As Integer) As Boolean
            Get
                Return Lookup(_ossUsePP, Key(s, h), False)
            End Get
            Set(ByVal value As Boolean)
                _ossUsePP(Key(s, h)) = value
            End Set
        End Property

        ''' <summary>
        ''' Results are stored per unit as ChOss stores them: the line gives the unit drawn into it,
        ''' and the key is Key(unit, s, r), so a unit keeps its results when the draw moves it.
        ''' </summary>
        Public Shared Property OssRRE(ByVal s As Integer, ByVal h As Integer, ByVal r As Integer, ByVal l As Integer) As String
            Get
                ' Trace: with OssDraw(2, 1, 4) = "u7", OssRRE(2, 1, 3, 4) looks up "u7.2.3". The
                ' same unit drawn into another heat of session 2 reads the same value.
                Dim uID As String = OssDraw(s, h, l)
                ' An empty line returns "" at once, without building a key.
                If uID = "" Then Return ""
                Return Lookup(_ossRRE, Key(uID, s, r), "")
            End Get
            Set(ByVal value As String)
                ' The key is built from the draw at the time of the call, so set OssDraw for the
                ' line before writing its results. A value written earlier is not moved when the
                ' draw changes later.
                _ossRRE(Key(OssDraw(s, h, l), s, r)) = value
            End Set
        End Property

        Public Shared Property OssRRS(ByVal s As Integer, ByVal h As Integer, ByVal r As Integer, ByVal l As Integer) As String
            Get
                ' Same scheme as OssRRE, but with its own dictionary and the key Key(unit, s, r).
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return Lookup(_ossRRS, Key(uID, s, r), "")
            End Get
            Set(ByVal value As String)
                _ossRRS(Key(OssDraw(s, h, l), s, r)) = value
            End Set
        End Property

        ''' <summary>
        ''' Per-line values below are kept per unit and session, Key(unit, s), like ChOss.PP.
        ''' </summary>
        Public Shared Property OssTRRE(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' There is no race index: one value per unit and session, e.g. "u7.2", shared by
                ' every heat of session s that holds the unit.
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return Lookup(_ossTRRE, Key(uID, s), "")
            End Get
            Set(ByVal value As String)
                _ossTRRE(Key(OssDraw(s, h, l), s)) = value
            End Set
        End Property

        Public Shared Property OssPP(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' Same as OssTRRE but stored in _ossPP. The h and l arguments only serve to find
                ' the unit.
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return Lookup(_ossPP, Key(uID, s), "")
            End Get
            Set(ByVal value As String)
                _ossPP(Key(OssDraw(s, h, l), s)) = value
            End Set
        End Property

        Public Shared Property OssPos(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' Position text per unit and session, stored under Key(unit, s).
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return Lookup(_ossPos, Key(uID, s), "")
            End Get
            Set(ByVal value As String)
                _ossPos(Key(OssDraw(s, h, l), s)) = value
            End Set
        End Property

        Public Shared Property OssTotal(ByVal u As String, ByVal s As Integer) As String
            Get
                ' The unit-based form reads the dictionary directly. Visual Basic picks this
                ' overload from its two arguments of type String and Integer.
                Return Lookup(_ossTotal, Key(u, s), "")
            End Get
            Set(ByVal value As String)
                _ossTotal(Key(u, s)) = value
            End Set
        End Property

        Public Shared Property OssTotal(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' The line-based form finds the unit and then forwards to the unit-based form, so
                ' both forms read and write the same _ossTotal entry. With OssDraw(2, 1, 4) =
                ' "u7", OssTotal(2, 1, 4) and OssTotal("u7", 2) are one value.
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return OssTotal(uID, s)
            End Get
            Set(ByVal value As String)
                ' The setter forwards too, and its key uses the draw as it is at the call.
                OssTotal(OssDraw(s, h, l), s) = value
            End Set
        End Property

        Public Shared Property OssCF(ByVal u As String, ByVal s As Integer) As String
            Get
                Return Lookup(_ossCF, Key(u, s), "")
            End Get
            Set(ByVal value As String)
                _ossCF(Key(u, s)) = value
            End Set
        End Property

        Public Shared Property OssCF(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' Same forwarding as OssTotal, applied to _ossCF.
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return OssCF(uID, s)
            End Get
            Set(ByVal value As String)
                OssCF(OssDraw(s, h, l), s) = value
            End Set
        End Property

        Public Shared Property OssGT(ByVal u As String, ByVal s As Integer) As String
            Get
                Return Lookup(_ossGT, Key(u, s), "")
            End Get
            Set(ByVal value As String)
                _ossGT(Key(u, s)) = value
            End Set
        End Property

        Public Shared Property OssGT(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' Same forwarding as OssTotal, applied to _ossGT.
                Dim uID As String = OssDraw(s, h, l)
                If uID = "" Then Return ""
                Return OssGT(uID, s)
            End Get
            Set(ByVal value As String)
                OssGT(OssDraw(s, h, l), s) = value
            End Set
        End Property

        ''' <summary>
        ''' The grand total of unit u where session s has one (hasGT), else its session total.
        ''' </summary>
        Public Shared Function OssGTorTotal(ByVal u As String, ByVal s As Integer) As String
            ' hasGT(s) decides which dictionary is read. Neither value is computed here, so a unit
            ' with no entry in the chosen dictionary gives "".
            If hasGT(s) Then Return OssGT(u, s)
            Return OssTotal(u, s)
        End Function

        ''' <summary>
        ''' The "uTB" placeholder of an unresolved tie break shows as "Unresolved TB", as in ChOss.
        ''' </summary>
        Public Shared Function OssUnitName(ByVal s As Integer, ByVal h As Integer, ByVal l As Integer) As String
            Dim unit As String = OssDraw(s, h, l)
            ' Checked before UnitName so the placeholder is never looked up as a unit id. An empty
            ' line passes "" on to UnitName.
            If unit = "uTB" Then Return "Unresolved TB"
            Return UnitName(unit)
        End Function

        ''' <summary>
        ''' The number of lines over all heats of session s.
        ''' </summary>
        Public Shared Function OssNumTPI(ByVal s As Integer) As Integer
            Dim numTPI As Integer = 0
            ' Sums the lines over heats 1 to OssNumHeats(s): 2 heats of 6 and 5 lines give 11.
            ' With no heats the loop runs no times and the result is 0.
            For h As Integer = 1 To OssNumHeats(s)
                numTPI += OssNumLines(s, h)
            Next
            Return numTPI
        End Function

        Public Shared Function MaxUsedTPIs() As Integer
            Dim maxTPIs As Integer = 0
            ' Takes the largest OssNumTPI over sessions 1 to TotNumSessions(): 11, 14 and 9 give
            ' 14. No sessions, or only empty ones, give 0.
            For s As Integer = 1 To TotNumSessions()
                If maxTPIs < OssNumTPI(s) Then maxTPIs = OssNumTPI(s)
            Next
            Return maxTPIs
        End Function

        ''' <summary>
        ''' The letters of the final heats, "ABC..." for foreward, else reversed ("...CBA").
        ''' </summary>
        Public Shared Function FinalCharSequence(ByVal foreward As Boolean, ByVal totNumHeats As Integer) As String
            ' Left returns the whole alphabet when totNumHeats is above 26, so at most 26 letters
            ' come back. A count of 0 gives "", and a negative count makes Left throw
            ' ArgumentException.
            Dim sequence As String = Left("ABCDEFGHIJKLMNOPQRSTUVWXYZ", totNumHeats)
            If foreward Then Return sequence
            ' Example: 4 heats give "ABCD" forward and "DCBA" otherwise.
            Return StrReverse(sequence)
        End Function

        Public Shared Property OssTPIName(ByVal tc As Integer) As String
            Get
                Return Lookup(_ossTPIName, Key(tc), "")
            End Get
            Set(ByVal value As String)
                _ossTPIName(Key(tc)) = value
            End Set
        End Property

        Public Shared Property TB1_NumTPIinGroups(ByVal g As Integer) As Integer
            Get
                Return Lookup(_tb1_NumTPIinGroups, Key(g), 0)
            End Get
            Set(ByVal value As Integer)
                _tb1_NumTPIinGroups(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB1_GroupDescription(ByVal g As Integer) As String
            Get
                Return Lookup(_tb1_GroupDescription, Key(g), "")
            End Get
            Set(ByVal value As String)
                _tb1_GroupDescription(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB1_StartLowestFinal(ByVal g As Integer) As String
            Get
                Return Lookup(_tb1_StartLowestFinal, Key(g), "")
            End Get
            Set(ByVal value As String)
                _tb1_StartLowestFinal(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB1_Processed(ByVal g As Integer) As Boolean
            Get
                ' A group never set counts as not processed.
                Return Lookup(_tb1_Processed, Key(g), False)
            End Get
            Set(ByVal value As Boolean)
                _tb1_Processed(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB1_Pos(ByVal g As Integer, ByVal m As Integer) As String
            Get
                ' Group and member make the key: member 3 of group 2 is "2.3". TB1_Pos and
                ' TB1_UnitID use the same key, so one g, m pair gives both the position and the
                ' unit of one member.
                Return Lookup(_tb1_Pos, Key(g, m), "")
            End Get
            Set(ByVal value As String)
                _tb1_Pos(Key(g, m)) = value
            End Set
        End Property

        Public Shared Property TB1_UnitID(ByVal g As Integer, ByVal m As Integer) As String
            Get
                Return Lookup(_tb1_UnitID, Key(g, m), "")
            End Get
            Set(ByVal value As String)
                _tb1_UnitID(Key(g, m)) = value
            End Set
        End Property

        Public Shared Property TB2_NumTPIinGroups(ByVal g As Integer) As Integer
            Get
                ' The TB2_ members repeat the TB1_ scheme over their own dictionaries. Nothing is
                ' shared between the two sets.
                Return Lookup(_tb2_NumTPIinGroups, Key(g), 0)
            End Get
            Set(ByVal value As Integer)
                _tb2_NumTPIinGroups(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB2_GroupDescription(ByVal g As Integer) As String
            Get
                Return Lookup(_tb2_GroupDescription, Key(g), "")
            End Get
            Set(ByVal value As String)
                _tb2_GroupDescription(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB2_StartLowestFinal(ByVal g As Integer) As String
            Get
                Return Lookup(_tb2_StartLowestFinal, Key(g), "")
            End Get
            Set(ByVal value As String)
                _tb2_StartLowestFinal(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB2_Processed(ByVal g As Integer) As Boolean
            Get
                Return Lookup(_tb2_Processed, Key(g), False)
            End Get
            Set(ByVal value As Boolean)
                _tb2_Processed(Key(g)) = value
            End Set
        End Property

        Public Shared Property TB2_Pos(ByVal g As Integer, ByVal m As Integer) As String
            Get
                Return Lookup(_tb2_Pos, Key(g, m), "")
            End Get
            Set(ByVal value As String)
                _tb2_Pos(Key(g, m)) = value
            End Set
        End Property

        Public Shared Property TB2_UnitID(ByVal g As Integer, ByVal m As Integer) As String
            Get
                Return Lookup(_tb2_UnitID, Key(g, m), "")
            End Get
            Set(ByVal value As String)
                _tb2_UnitID(Key(g, m)) = value
            End Set
        End Property

        Public Shared Property TBeF(ByVal h As Integer) As Boolean
            Get
                ' Keyed by heat number alone, with no session.
                Return Lookup(_tbeF, Key(h), False)
            End Get
            Set(ByVal value As Boolean)
                _tbeF(Key(h)) = value
            End Set
        End Property

        ''' <summary>
        ''' As in ChOss, line l of heat h in the last final gives the unit, whose id alone is the key.
        ''' </summary>
        Public Shared Property TBeFPos(ByVal h As Integer, ByVal l As Integer) As String
            Get
                ' The session comes from LastFinal() on each call, in the getter and the setter
                ' alike. The stored value is keyed by the unit id alone, e.g. "u7", so it follows
                ' the unit across the heats and lines of that final.
                Dim uID As String = OssDraw(LastFinal(), h, l)
                If uID = "" Then Return ""
                Return Lookup(_tbeFPos, Key(uID), "")
            End Get
            Set(ByVal value As String)
                ' As with the other line-based setters, the draw must already hold the unit when
                ' the value is written.
                _tbeFPos(Key(OssDraw(LastFinal(), h, l))) = value
            End Set
        End Property

        Public Shared Property TBeFGroup(ByVal h As Integer, ByVal l As Integer) As String
            Get
                Dim uID As String = OssDraw(LastFinal(), h, l)
                If uID = "" Then Return ""
                ' Same scheme as TBeFPos, stored in _tbeFGroup.
                Return Lookup(_tbeFGroup, Key(uID), "")
            End Get
            Set(ByVal value As String)
                _tbeFGroup(Key(OssDraw(LastFinal(), h, l))) = value
            End Set
        End Property

        Public Shared Property OSSTPIHatColName(ByVal l As Integer) As String
            Get
                Return Lookup(_ossTPIHatColName, Key(l), "")
            End Get
            Set(ByVal value As String)
                _ossTPIHatColName(Key(l)) = value
            End Set
        End Property

        Public Shared Property OSSTPIHatColShortCode(ByVal l As Integer) As String
            Get
                Return Lookup(_ossTPIHatColShortCode, Key(l), "")
            End Get
            Set(ByVal value As String)
                _ossTPIHatColShortCode(Key(l)) = value
            End Set
        End Property

        Public Shared Property OSSTPIHatColor(ByVal l As Integer) As Drawing.Color
            Get
                ' Color.Empty means no colour has been set. The reader rebuilds a colour from the
                ' integer text with Color.FromArgb, so the file holds the ARGB value as a whole
                ' number.
                Return Lookup(_ossTPIHatColor, Key(l), Drawing.Color.Empty)
            End Get
            Set(ByVal value As Drawing.Color)
                _ossTPIHatColor(Key(l)) = value
            End Set
        End Property

        Public Shared Property OSSTPICustomID(ByVal l As Integer) As String
            Get
                Return Lookup(_ossTPICustomID, Key(l), "")
            End Get
            Set(ByVal value As String)
                _ossTPICustomID(Key(l)) = value
            End Set
        End Property

        Public Shared Property HeatStartWeekday(ByVal s As Integer, ByVal h As Integer) As String
            Get
                Return Lookup(_heatStartWeekday, Key(s, h), "")
            End Get
            Set(ByVal value As String)
                _heatStartWeekday(Key(s, h)) = value
            End Set
        End Property

        Public Shared Property HeatStartTime(ByVal s As Integer, ByVal h As Integer) As Date
            Get
                ' Nothing for a Date gives its default, midnight of 1 January of year 1, for a
                ' heat that was never scheduled.
                Return Lookup(_heatStartTime, Key(s, h), Nothing)
            End Get
            Set(ByVal value As Date)
                _heatStartTime(Key(s, h)) = value
            End Set
        End Property

        Public Shared Property HeatArena(ByVal s As Integer, ByVal h As Integer) As String
            Get
                Return Lookup(_heatArena, Key(s, h), "")
            End Get
            Set(ByVal value As String)
                _heatArena(Key(s, h)) = value
            End Set
        End Property

        ' The All/Reset pairs hand the score sheet data to ChOss and take it back: AllX returns
        ' the dictionary itself, ResetX replaces it with a copy of newValues.
        Public Shared Function AllOssNumHeats() As Dictionary(Of String, Integer)
            Return _ossNumHeats
        End Function
        Public Shared Sub ResetOssNumHeats(ByVal newValues As Dictionary(Of String, Integer))
            ' Because the copy is new, a dictionary obtained earlier from AllOssNumHeats keeps the
            ' old entries, and later changes to newValues do not reach Comp. The same holds for
            ' every ResetX below.
            _ossNumHeats = New Dictionary(Of String, Integer)(newValues)
        End Sub
        Public Shared Function AllOsxNumRaces() As Dictionary(Of String, Integer)
            Return _osxNumRaces
        End Function
        Public Shared Sub ResetOsxNumRaces(ByVal newValues As Dictionary(Of String, Integer))
            _osxNumRaces = New Dictionary(Of String, Integer)(newValues)
        End Sub
        Public Shared Function AllOssNumLines() As Dictionary(Of String, Integer)
            Return _ossNumLines
        End Function
        Public Shared Sub ResetOssNumLines(ByVal newValues As Dictionary(Of String, Integer))
            _ossNumLines = New Dictionary(Of String, Integer)(newValues)
        End Sub
        Public Shared Function AllOssHS() As Dictionary(Of String, HeatStatus)
            Return _ossHS
        End Function
        Public Shared Sub ResetOssHS(ByVal newValues As Dictionary(Of String, HeatStatus))
            _ossHS = New Dictionary(Of String, HeatStatus)(newValues)
        End Sub
        Public Shared Function AllOssRS() As Dictionary(Of String, RaceStatus)
            Return _ossRS
        End Function
        Public Shared Sub ResetOssRS(ByVal newValues As Dictionary(Of String, RaceStatus))
            _ossRS = New Dictionary(Of String, RaceStatus)(newValues)
        End Sub
        Public Shared Function AllOsxAdvancedRacesMode() As Dictionary(Of String, Boolean)
            Return _osxAdvancedRacesMode
        End Function
        Public Shared Sub ResetOsxAdvancedRacesMode(ByVal newValues As Dictionary(Of String, Boolean))
            _osxAdvancedRacesMode = New Dictionary(Of String, Boolean)(newValues)
        End Sub
        Public Shared Function AllOsxRaces() As Dictionary(Of String, String)
            Return _osxRaces
        End Function
        Public Shared Sub ResetOsxRaces(ByVal newValues As Dictionary(Of String, String))
            _osxRaces = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssDraw() As Dictionary(Of String, String)
            ' OssDraw is the map that every line-based result property reads, so resetting it
            ' changes which unit each line shows without moving any stored result.
            Return _ossDraw
        End Function
        Public Shared Sub ResetOssDraw(ByVal newValues As Dictionary(Of String, String))
            _ossDraw = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssRRE() As Dictionary(Of String, String)
            Return _ossRRE
        End Function
        Public Shared Sub ResetOssRRE(ByVal newValues As Dictionary(Of String, String))
            ' The RRE, RRS, PP, Total, CF, GT and Pos dictionaries are keyed by unit. A dictionary
            ' passed to one of these resets must carry keys in the Key(unit, s, r) or Key(unit, s)
            ' form for the properties to find them.
            _ossRRE = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssRRS() As Dictionary(Of String, String)
            Return _ossRRS
        End Function
        Public Shared Sub ResetOssRRS(ByVal newValues As Dictionary(Of String, String))
            _ossRRS = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssPP() As Dictionary(Of String, String)
            Return _ossPP
        End Function
        Public Shared Sub ResetOssPP(ByVal newValues As Dictionary(Of String, String))
            _ossPP = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssTotal() As Dictionary(Of String, String)
            Return _ossTotal
        End Function
        Public Shared Sub ResetOssTotal(ByVal newValues As Dictionary(Of String, String))
            _ossTotal = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssCF() As Dictionary(Of String, String)
            Return _ossCF
        End Function
        Public Shared Sub ResetOssCF(ByVal newValues As Dictionary(Of String, String))
            _ossCF = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssGT() As Dictionary(Of String, String)
            Return _ossGT
        End Function
        Public Shared Sub ResetOssGT(ByVal newValues As Dictionary(Of String, String))
            _ossGT = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllOssPos() As Dictionary(Of String, String)
            Return _ossPos
        End Function
        Public Shared Sub ResetOssPos(ByVal newValues As Dictionary(Of String, String))
            _ossPos = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllTBeF() As Dictionary(Of String, Boolean)
            Return _tbeF
        End Function
        Public Shared Sub ResetTBeF(ByVal newValues As Dictionary(Of String, Boolean))
            ' _tbeF takes heat numbers as keys, while _tbeFPos and _tbeFGroup below take unit ids.
            _tbeF = New Dictionary(Of String, Boolean)(newValues)
        End Sub
        Public Shared Function AllTBeFPos() As Dictionary(Of String, String)
            Return _tbeFPos
        End Function
        Public Shared Sub ResetTBeFPos(ByVal newValues As Dictionary(Of String, String))
            _tbeFPos = New Dictionary(Of String, String)(newValues)
        End Sub
        Public Shared Function AllTBeFGroup() As Dictionary(Of String, String)
            Return _tbeFGroup
        End Function
        Public Shared Sub ResetTBeFGroup(ByVal newValues As Dictionary(Of String, String))
            _tbeFGroup = New Dictionary(Of String, String)(newValues)
        End Sub

        Public Shared Sub ClearComp460_Form5()
            ' Resets every Form 5 setting and renews each score sheet, tie-break, hat and schedule
            ' dictionary. The Form 3 unit data and the Form 4 draw are left as they are.
            _ossStatus = 0 : _totNumTPIs = 0
            ' Nothing assigned to an enum field gives its zero value.
            _tb1_Exists = False : _tb1_Status = Nothing : _tb1_NumGroups = 0
            _tb2_Exists = False : _tb2_Status = Nothing : _tb2_NumGroups = 0
            _sesPreResCreated = 0 : _ossTestMode = False : _ossAutoUploadMode = False : _assistLiveStream = False
            _sfPopMethod = 0 : _ossCountBack = False : _cftoFinals = False : _posMode = False
            _totalsOnly = False : _lowerFinals = False : _numUpperFinals = 0 : _numLowerFinals = 0 : _b_FinalNum = 0
            _ossTPIIDType = 0 : _ossTPICustomIDUsed = False
            _defaultStartWeekday = Nothing : _defaultStartTime = Nothing : _defaultArena = Nothing
            _numRaceNameOverrides = 0
            Renew(_ossNumHeats) : Renew(_ossNumRaces) : Renew(_osxNumRaces) : Renew(_ossNumLines)
            Renew(_ossHS) : Renew(_ossRS) : Renew(_ossRaces) : Renew(_osxAdvancedRacesMode) : Renew(_osxRaces)
            Renew(_ossDraw) : Renew(_ossRRE) : Renew(_ossTRRE) : Renew(_ossRRS) : Renew(_ossUsePP) : Renew(_ossPP)
            Renew(_ossTotal) : Renew(_ossCF) : Renew(_ossGT) : Renew(_ossPos) : Renew(_ossTPIName)
            Renew(_tb1_NumTPIinGroups) : Renew(_tb1_GroupDescription) : Renew(_tb1_StartLowestFinal)
            Renew(_tb1_Processed) : Renew(_tb1_Pos) : Renew(_tb1_UnitID)
            Renew(_tb2_NumTPIinGroups) : Renew(_tb2_GroupDescription) : Renew(_tb2_StartLowestFinal)
            Renew(_tb2_Processed) : Renew(_tb2_Pos) : Renew(_tb2_UnitID)
            Renew(_tbeF) : Renew(_tbeFPos) : Renew(_tbeFGroup)
            Renew(_ossTPIHatColName) : Renew(_ossTPIHatColShortCode) : Renew(_ossTPIHatColor) : Renew(_ossTPICustomID)
            Renew(_heatStartWeekday) : Renew(_heatStartTime) : Renew(_heatArena)
        End Sub
#End Region

#Region "Forms 6, 7 and 8"
        ' Form 6 (signs) has no members that the program calls; its settings only pass through the file.
        Private Shared _f6PrintType As Integer
        ''' <summary>
        ''' Filled by the label readers whose labels start with "F6", and reset by
        ''' ClearComp460_Form6.
        ''' </summary>
        Private Shared _f6Heading, _f6CustHeadingText, _f6AddInfoText1, _f6AddInfoText2 As String
        Private Shared _f6HeadingStd, _f6HeadingCust, _f6Header, _f6Footer, _f6AddText1, _f6AddText2 As Boolean
        Private Shared _f6GroupName, _f6TrainerName, _f6TrainerPhone, _f6RiderName, _f6RiderPhone, _f6PonyName As Boolean

        ' Form 7 (arena party) and form 8 (assistant referees) hold the same settings.
        Public Shared Property ApWarnUserAboutTpiUpdates As Boolean
        ''' <summary>
        ''' ApWarnUserAboutTpiUpdates and ArWarnUserAboutTpiUpdates are the two Form 7 and 8
        ''' settings that have properties. The other ap and ar values below are private fields
        ''' filled by label readers.
        ''' </summary>
        Public Shared Property ArWarnUserAboutTpiUpdates As Boolean
        ''' <summary>
        ''' Form 7 values. Each is read from the label of the same name with an "Ap" prefix, e.g.
        ''' "ApLinesSes" sets _apLinesSes.
        ''' </summary>
        Private Shared _apLinesSes, _apLinesSF, _apLinesFin, _apMaxNumHeats, _apMaxGenLines As Integer
        Private Shared _apDistSesNormal, _apDistSfNormal, _apDistFinNormal As Integer
        Private Shared _apDistSesDouble, _apDistSfDouble, _apDistFinDouble As Integer
        Private Shared _apMaxNumLines, _apMaxNumLinesSes, _apMaxNumLinesSF, _apMaxNumLinesFin As Integer
        ''' <summary>
        ''' The per-key dictionaries store entries under the keys given by the file, because their
        ''' readers use the key text exactly as it is.
        ''' </summary>
        Private Shared _apNumHeats, _apNumLines As Dictionary(Of String, Integer)
        Private Shared _ap As Dictionary(Of String, String)
        ''' <summary>
        ''' Form 8 repeats Form 7 under the "Ar" prefix, in separate fields.
        ''' </summary>
        Private Shared _arLinesSes, _arLinesSF, _arLinesFin, _arMaxNumHeats, _arMaxGenLines As Integer
        Private Shared _arDistSesNormal, _arDistSfNormal, _arDistFinNormal As Integer
        Private Shared _arDistSesDouble, _arDistSfDouble, _arDistFinDouble As Integer
        Private Shared _arMaxNumLines, _arMaxNumLinesSes, _arMaxNumLinesSF, _arMaxNumLinesFin As Integer
        Private Shared _arNumHeats, _arNumLines As Dictionary(Of String, Integer)
        Private Shared _ar As Dictionary(Of String, String)

        ''' <summary>
        ''' Form 6 holds only scalars, so this clear has no Renew.
        ''' </summary>
        Public Shared Sub ClearComp460_Form6()
            _f6PrintType = 0 : _f6Heading = Nothing : _f6CustHeadingText = Nothing
            _f6AddInfoText1 = Nothing : _f6AddInfoText2 = Nothing
            _f6HeadingStd = False : _f6HeadingCust = False : _f6Header = False : _f6Footer = False
            _f6AddText1 = False : _f6AddText2 = False
            _f6GroupName = False : _f6TrainerName = False : _f6TrainerPhone = False
            _f6RiderName = False : _f6RiderPhone = False : _f6PonyName = False
        End Sub

        ''' <summary>
        ''' Sets the Form 7 values to 0 or False and renews its three dictionaries. Form 8 is
        ''' cleared by its own sub below.
        ''' </summary>
        Public Shared Sub ClearComp460_Form7()
            _apWarnUserAboutTpiUpdates = False
            _apLinesSes = 0 : _apLinesSF = 0 : _apLinesFin = 0 : _apMaxNumHeats = 0 : _apMaxGenLines = 0
            _apDistSesNormal = 0 : _apDistSfNormal = 0 : _apDistFinNormal = 0
            _apDistSesDouble = 0 : _apDistSfDouble = 0 : _apDistFinDouble = 0
            _apMaxNumLines = 0 : _apMaxNumLinesSes = 0 : _apMaxNumLinesSF = 0 : _apMaxNumLinesFin = 0
            Renew(_apNumHeats) : Renew(_apNumLines) : Renew(_ap)
        End Sub

        ''' <summary>
        ''' Same as ClearComp460_Form7, applied to the Form 8 fields.
        ''' </summary>
        Public Shared Sub ClearComp460_Form8()
            _arWarnUserAboutTpiUpdates = False
            _arLinesSes = 0 : _arLinesSF = 0 : _arLinesFin = 0 : _arMaxNumHeats = 0 : _arMaxGenLines = 0
            _arDistSesNormal = 0 : _arDistSfNormal = 0 : _arDistFinNormal = 0
            _arDistSesDouble = 0 : _arDistSfDouble = 0 : _arDistFinDouble = 0
            _arMaxNumLines = 0 : _arMaxNumLinesSes = 0 : _arMaxNumLinesSF = 0 : _arMaxNumLinesFin = 0
            Renew(_arNumHeats) : Renew(_arNumLines) : Renew(_ar)
        End Sub
#End Region

#Region "Reading the competition file"
        ''' <summary>
        ''' One setter per label that SaveComp460x writes. Each takes the key and the value text of
        ''' a line and stores the value in the field the label was written from.
        ''' </summary>
        Private Shared ReadOnly _labelReaders As New Dictionary(Of String, Action(Of String, String)) From {
            {"FormIsSaved", Sub(k, v) _formIsSaved(k) = CBool(v)},
            {"FormHasMandentoryData", Sub(k, v) _formHasMandentoryData(k) = CBool(v)},
            {"Dummy", Sub(k, v)
                          ' The separator line of a form section holds nothing to store.
                      End Sub},
            {"Id", Sub(k, v) _id = v},
            {"Name", Sub(k, v) _name = v},
            {"Location", Sub(k, v) _location = v},
            {"Duration", Sub(k, v) _duration = v},
            {"OneDayComp", Sub(k, v) _oneDayComp = CBool(v)},
            {"Type", Sub(k, v) _type = v},
            {"NumSessions", Sub(k, v) _numSessions = CInt(v)},
            {"NumSemiFinals", Sub(k, v) _numSemiFinals = CInt(v)},
            {"NumFinals", Sub(k, v) _numFinals = CInt(v)},
            {"UseMultiLguPrints", Sub(k, v) _useMultiLguPrints = CBool(v)},
            {"StartDate", Sub(k, v) _startDate = Date.Parse(v)},
            {"EndDate", Sub(k, v) _endDate = Date.Parse(v)},
            {"UpperLeftLogo", Sub(k, v) _upperLeftLogo = v},
            {"UpperRightLogo", Sub(k, v) _upperRightLogo = v},
            {"HostName", Sub(k, v) _hostName = v},
            {"EventLevel", Sub(k, v) _eventLevel = v},
            {"ClassLevel", Sub(k, v) _classLevel = v},
            {"AgeGroup", Sub(k, v) _ageGroup = v},
            {"SpecifyRacesIndividualy", Sub(k, v) _specifyRacesIndividualy = CBool(v)},
            {"MaxNumRaces", Sub(k, v) _maxNumRaces = CInt(v)},
            {"RaceType", Sub(k, v) _raceType = v},
            {"NumRaces", Sub(k, v) _numRaces(k) = CInt(v)},
            {"RaceName", Sub(k, v) _raceName(k) = v},
            {"AfinalOnly", Sub(k, v) _afinalOnly(k) = CBool(v)},
            {"NumTBRaces", Sub(k, v) _numTBRaces = CInt(v)},
            {"TB_Race", Sub(k, v) _tB_Race(k) = v},
            {"UseSwapRacesInEvenHeats", Sub(k, v) _useSwapRacesInEvenHeats = CBool(v)},
            {"SwapRacesInThisSession", Sub(k, v) _swapRacesInThisSession(k) = CBool(v)},
            {"LastAddedUnitID", Sub(k, v) _lastAddedUnitID = v},
            {"LastAddedRiderStartNumber", Sub(k, v) _lastAddedRiderStartNumber = CInt(v)},
            {"UnitID", Sub(k, v) _unitID.Add(v)},
            {"Layout", Sub(k, v) _layout3 = CType([Enum].Parse(GetType(LayoutForm3), v), LayoutForm3)},
            {"UseF3TrainerPanel", Sub(k, v) _useF3TrainerPanel = CBool(v)},
            {"UseF3Guardian", Sub(k, v) _useF3ParentPanel = CBool(v)},
            {"UseF3Groom", Sub(k, v) _useGroom = CBool(v)},
            {"UseF3ArenaParty", Sub(k, v) _useArenaParty = CBool(v)},
            {"UseF3AssRef", Sub(k, v) _useAssRef = CBool(v)},
            {"UseF3NationalFlags", Sub(k, v) _useNationalFlags = CBool(v)},
            {"UseF3AddInfo", Sub(k, v) _useAddInfo = CBool(v)},
            {"UseRiderStartNumbers", Sub(k, v) _useRiderStartNumbers = CBool(v)},
            {"UnitName", Sub(k, v) _unitName(k) = v},
            {"UnitColor", Sub(k, v) _ridingColor(k) = v},
            {"UnitClub", Sub(k, v) _unitClub(k) = v},
            {"UnitPhone", Sub(k, v) _unitPhone(k) = v},
            {"UnitEmail", Sub(k, v) _unitEmail(k) = v},
            {"TrainerName", Sub(k, v) _trainerName(k) = v},
            {"TrainerClub", Sub(k, v) _trainerClub(k) = v},
            {"TrainerLicence", Sub(k, v) _trainerLicence(k) = v},
            {"TrainerAge", Sub(k, v) _trainerAge(k) = v},
            {"TrainerPhone", Sub(k, v) _trainerPhone(k) = v},
            {"TrainerEmail", Sub(k, v) _trainerEmail(k) = v},
            {"RiderStartNumber", Sub(k, v) _riderStartNumber(k) = v},
            {"RiderName", Sub(k, v) _riderName(k) = v},
            {"RiderClub", Sub(k, v) _riderClub(k) = v},
            {"RiderLicence", Sub(k, v) _riderLicence(k) = v},
            {"RiderAge", Sub(k, v) _riderAge(k) = v},
            {"RiderPhone", Sub(k, v) _riderPhone(k) = v},
            {"RiderEmail", Sub(k, v) _riderEmail(k) = v},
            {"RiderHeight", Sub(k, v) _riderHeight(k) = v},
            {"RiderWeight", Sub(k, v) _riderWeight(k) = v},
            {"PonyName", Sub(k, v) _ponyName(k) = v},
            {"PonyLicence", Sub(k, v) _ponyLicence(k) = v},
            {"PonyAge", Sub(k, v) _ponyAge(k) = v},
            {"PonyHeight", Sub(k, v) _ponyHeight(k) = v},
            {"PonyGender", Sub(k, v) _ponySex(k) = v},
            {"PonyOwner", Sub(k, v) _ponyOwner(k) = v},
            {"GuardianName", Sub(k, v) _guardianName(k) = v},
            {"GuardianPhone", Sub(k, v) _guardianPhone(k) = v},
            {"GuardianEmail", Sub(k, v) _guardianEmail(k) = v},
            {"GroomName", Sub(k, v) _groomName(k) = v},
            {"GroomPhone", Sub(k, v) _groomPhone(k) = v},
            {"GroomEmail", Sub(k, v) _groomEmail(k) = v},
            {"ArenaPartyName", Sub(k, v) _arenaPartyName(k) = v},
            {"ArenaPartyClub", Sub(k, v) _arenaPartyClub(k) = v},
            {"AssRefName", Sub(k, v) _assRefName(k) = v},
            {"AssRefClub", Sub(k, v) _assRefClub(k) = v},
            {"AssRefGrade", Sub(k, v) _assRefLevel(k) = v},
            {"AssRefAge", Sub(k, v) _assRefAge(k) = v},
            {"AddInfo", Sub(k, v) _addInfo(k) = v},
            {"Nationality", Sub(k, v) _nationality(k) = v},
            {"F3BulkReadConfig", Sub(k, v) _f3BulkReadConfig(k) = v},
            {"NumHeats", Sub(k, v) _numHeats(k) = CInt(v)},
            {"NumLines", Sub(k, v) _numLines(k) = CInt(v)},
            {"DrawNumber", Sub(k, v) _drawNumber(k) = CInt(v)},
            {"Draw", Sub(k, v) _draw(k) = v},
            {"MaxNumLines", Sub(k, v) _maxNumLines = CInt(v)},
            {"DrawMode", Sub(k, v) _drawMode = v},
            {"ImgaDrawPartsDone", Sub(k, v) _imgaDrawPartsDone = CInt(v)},
            {"AssistantRefereesType", Sub(k, v) _assistantRefereesType(k) = v},
            {"ArenaPartyType", Sub(k, v) _arenaPartyType(k) = v},
            {"OssStatus", Sub(k, v) _ossStatus = CInt(v)},
            {"OssNumHeats", Sub(k, v) _ossNumHeats(k) = CInt(v)},
            {"OssNumRaces", Sub(k, v) _ossNumRaces(k) = CInt(v)},
            {"OsxNumRaces", Sub(k, v) _osxNumRaces(k) = CInt(v)},
            {"OssNumLines", Sub(k, v) _ossNumLines(k) = CInt(v)},
            {"OssHS", Sub(k, v) _ossHS(k) = M4.String2HS(v)},
            {"OssRS", Sub(k, v) _ossRS(k) = M4.String2RS(v)},
            {"OssRaces", Sub(k, v) _ossRaces(k) = v},
            {"OsxAdvancedRacesMode", Sub(k, v) _osxAdvancedRacesMode(k) = CBool(v)},
            {"OsxRaces", Sub(k, v) _osxRaces(k) = v},
            {"OssDraw", Sub(k, v) _ossDraw(k) = v},
            {"OssRRE", Sub(k, v) _ossRRE(k) = v},
            {"OssTRRE", Sub(k, v) _ossTRRE(k) = v},
            {"OssRRS", Sub(k, v) _ossRRS(k) = v},
            {"OssUsePP", Sub(k, v) _ossUsePP(k) = CBool(v)},
            {"OssPP", Sub(k, v) _ossPP(k) = v},
            {"OssTotal", Sub(k, v) _ossTotal(k) = v},
            {"OssCF", Sub(k, v) _ossCF(k) = v},
            {"OssGT", Sub(k, v) _ossGT(k) = v},
            {"OssPos", Sub(k, v) _ossPos(k) = v},
            {"TotNumTPIs", Sub(k, v) _totNumTPIs = CInt(v)},
            {"OssTPIName", Sub(k, v) _ossTPIName(k) = v},
            {"TB1_Exists", Sub(k, v) _tb1_Exists = CBool(v)},
            {"TB1_Status", Sub(k, v) _tb1_Status = M4.String2TBS(v)},
            {"TB1_NumGroups", Sub(k, v) _tb1_NumGroups = CInt(v)},
            {"TB1_NumTPIinGroups", Sub(k, v) _tb1_NumTPIinGroups(k) = CInt(v)},
            {"TB1_GroupDescription", Sub(k, v) _tb1_GroupDescription(k) = v},
            {"TB1_StartLowestFinal", Sub(k, v) _tb1_StartLowestFinal(k) = v},
            {"TB1_Processed", Sub(k, v) _tb1_Processed(k) = CBool(v)},
            {"TB1_Pos", Sub(k, v) _tb1_Pos(k) = v},
            {"TB1_UnitID", Sub(k, v) _tb1_UnitID(k) = v},
            {"TB2_Exists", Sub(k, v) _tb2_Exists = CBool(v)},
            {"TB2_Status", Sub(k, v) _tb2_Status = M4.String2TBS(v)},
            {"TB2_NumGroups", Sub(k, v) _tb2_NumGroups = CInt(v)},
            {"TB2_NumTPIinGroups", Sub(k, v) _tb2_NumTPIinGroups(k) = CInt(v)},
            {"TB2_GroupDescription", Sub(k, v) _tb2_GroupDescription(k) = v},
            {"TB2_StartLowestFinal", Sub(k, v) _tb2_StartLowestFinal(k) = v},
            {"TB2_Processed", Sub(k, v) _tb2_Processed(k) = CBool(v)},
            {"TB2_Pos", Sub(k, v) _tb2_Pos(k) = v},
            {"TB2_UnitID", Sub(k, v) _tb2_UnitID(k) = v},
            {"TBeF", Sub(k, v) _tbeF(k) = CBool(v)},
            {"TBeFPos", Sub(k, v) _tbeFPos(k) = v},
            {"TBeFGroup", Sub(k, v) _tbeFGroup(k) = v},
            {"SesPreResCreated", Sub(k, v) _sesPreResCreated = CInt(v)},
            {"OssTestMode", Sub(k, v) _ossTestMode = CBool(v)},
            {"OssAutoUploadMode", Sub(k, v) _ossAutoUploadMode = CBool(v)},
            {"AssistLiveStream", Sub(k, v) _assistLiveStream = CBool(v)},
            {"SfPopMethod", Sub(k, v) _sfPopMethod = CInt(v)},
            {"OssCountBack", Sub(k, v) _ossCountBack = CBool(v)},
            {"CftoFinals", Sub(k, v) _cftoFinals = CBool(v)},
            {"PosMode", Sub(k, v) _posMode = CBool(v)},
            {"TotalsOnly", Sub(k, v) _totalsOnly = CBool(v)},
            {"LowerFinals", Sub(k, v) _lowerFinals = CBool(v)},
            {"NumUpperFinals", Sub(k, v) _numUpperFinals = CInt(v)},
            {"NumLowerFinals", Sub(k, v) _numLowerFinals = CInt(v)},
            {"B_FinalNum", Sub(k, v) _b_FinalNum = CInt(v)},
            {"OssTPIIDType", Sub(k, v) _ossTPIIDType = CInt(v)},
            {"OssTPIHatColName", Sub(k, v) _ossTPIHatColName(k) = v},
            {"OssTPIHatColShortCode", Sub(k, v) _ossTPIHatColShortCode(k) = v},
            {"OssTPIHatColor", Sub(k, v) _ossTPIHatColor(k) = Drawing.Color.FromArgb(CInt(v))},
            {"OssTPICustomIDUsed", Sub(k, v) _ossTPICustomIDUsed = CBool(v)},
            {"OssTPICustomID", Sub(k, v) _ossTPICustomID(k) = v},
            {"DefaultStartWeekday", Sub(k, v) _defaultStartWeekday = v},
            {"DefaultStartTime", Sub(k, v) _defaultStartTime = Date.Parse(v)},
            {"DefaultArena", Sub(k, v) _defaultArena = v},
            {"HeatStartWeekday", Sub(k, v) _heatStartWeekday(k) = v},
            {"HeatStartTime", Sub(k, v) _heatStartTime(k) = Date.Parse(v)},
            {"HeatArena", Sub(k, v) _heatArena(k) = v},
            {"NumRaceNameOverrides", Sub(k, v) _numRaceNameOverrides = CInt(v)},
            {"F6PrintType", Sub(k, v) _f6PrintType = CInt(v)},
            {"F6Heading", Sub(k, v) _f6Heading = v},
            {"F6HeadingStd", Sub(k, v) _f6HeadingStd = CBool(v)},
            {"F6HeadingCust", Sub(k, v) _f6HeadingCust = CBool(v)},
            {"F6Header", Sub(k, v) _f6Header = CBool(v)},
            {"F6Footer", Sub(k, v) _f6Footer = CBool(v)},
            {"F6AddText1", Sub(k, v) _f6AddText1 = CBool(v)},
            {"F6AddText2", Sub(k, v) _f6AddText2 = CBool(v)},
            {"F6GroupName", Sub(k, v) _f6GroupName = CBool(v)},
            {"F6TrainerName", Sub(k, v) _f6TrainerName = CBool(v)},
            {"F6TrainerPhone", Sub(k, v) _f6TrainerPhone = CBool(v)},
            {"F6RiderName", Sub(k, v) _f6RiderName = CBool(v)},
            {"F6RiderPhone", Sub(k, v) _f6RiderPhone = CBool(v)},
            {"F6PonyName", Sub(k, v) _f6PonyName = CBool(v)},
            {"F6CustHeadingText", Sub(k, v) _f6CustHeadingText = v},
            {"F6AddInfoText1", Sub(k, v) _f6AddInfoText1 = v},
            {"F6AddInfoText2", Sub(k, v) _f6AddInfoText2 = v},
            {"ApWarnUserAboutTpiUpdates", Sub(k, v) _apWarnUserAboutTpiUpdates = CBool(v)},
            {"ApLinesSes", Sub(k, v) _apLinesSes = CInt(v)},
            {"ApLinesSF", Sub(k, v) _apLinesSF = CInt(v)},
            {"ApLinesFin", Sub(k, v) _apLinesFin = CInt(v)},
            {"ApDistSesNormal", Sub(k, v) _apDistSesNormal = CInt(v)},
            {"ApDistSfNormal", Sub(k, v) _apDistSfNormal = CInt(v)},
            {"ApDistFinNormal", Sub(k, v) _apDistFinNormal = CInt(v)},
            {"ApDistSesDouble", Sub(k, v) _apDistSesDouble = CInt(v)},
            {"ApDistSfDouble", Sub(k, v) _apDistSfDouble = CInt(v)},
            {"ApDistFinDouble", Sub(k, v) _apDistFinDouble = CInt(v)},
            {"ApNumHeats", Sub(k, v) _apNumHeats(k) = CInt(v)},
            {"ApNumLines", Sub(k, v) _apNumLines(k) = CInt(v)},
            {"ApMaxNumHeats", Sub(k, v) _apMaxNumHeats = CInt(v)},
            {"ApMaxGenLines", Sub(k, v) _apMaxGenLines = CInt(v)},
            {"ApMaxNumLines", Sub(k, v) _apMaxNumLines = CInt(v)},
            {"ApMaxNumLinesSes", Sub(k, v) _apMaxNumLinesSes = CInt(v)},
            {"ApMaxNumLinesSF", Sub(k, v) _apMaxNumLinesSF = CInt(v)},
            {"ApMaxNumLinesFin", Sub(k, v) _apMaxNumLinesFin = CInt(v)},
            {"Ap", Sub(k, v) _ap(k) = v},
            {"ArWarnUserAboutTpiUpdates", Sub(k, v) _arWarnUserAboutTpiUpdates = CBool(v)},
            {"ArLinesSes", Sub(k, v) _arLinesSes = CInt(v)},
            {"ArLinesSF", Sub(k, v) _arLinesSF = CInt(v)},
            {"ArLinesFin", Sub(k, v) _arLinesFin = CInt(v)},
            {"ArDistSesNormal", Sub(k, v) _arDistSesNormal = CInt(v)},
            {"ArDistSfNormal", Sub(k, v) _arDistSfNormal = CInt(v)},
            {"ArDistFinNormal", Sub(k, v) _arDistFinNormal = CInt(v)},
            {"ArDistSesDouble", Sub(k, v) _arDistSesDouble = CInt(v)},
            {"ArDistSfDouble", Sub(k, v) _arDistSfDouble = CInt(v)},
            {"ArDistFinDouble", Sub(k, v) _arDistFinDouble = CInt(v)},
            {"ArNumHeats", Sub(k, v) _arNumHeats(k) = CInt(v)},
            {"ArNumLines", Sub(k, v) _arNumLines(k) = CInt(v)},
            {"ArMaxNumHeats", Sub(k, v) _arMaxNumHeats = CInt(v)},
            {"ArMaxGenLines", Sub(k, v) _arMaxGenLines = CInt(v)},
            {"ArMaxNumLines", Sub(k, v) _arMaxNumLines = CInt(v)},
            {"ArMaxNumLinesSes", Sub(k, v) _arMaxNumLinesSes = CInt(v)},
            {"ArMaxNumLinesSF", Sub(k, v) _arMaxNumLinesSF = CInt(v)},
            {"ArMaxNumLinesFin", Sub(k, v) _arMaxNumLinesFin = CInt(v)},
            {"Ar", Sub(k, v) _ar(k) = v}
        }

        ''' <summary>
        ''' The setter for a label of the competition file, or Nothing when the label is not one
        ''' that SaveComp460x writes.
        ''' </summary>
        Public Shared Function LabelReader(ByVal label As String) As Action(Of String, String)
            ' Labels are matched by the dictionary's default comparer, so exactly and
            ' case-sensitively: "Id" finds the ID reader and "ID" finds none. Some labels differ
            ' from the field they fill, such as "UnitColor" for _ridingColor, "PonyGender" for
            ' _ponySex and "AssRefGrade" for _assRefLevel.
            Dim reader As Action(Of String, String) = Nothing
            ' TryGetValue leaves reader as Nothing for an unknown label instead of throwing, so a
            ' caller must test the result before invoking it. The "Dummy" label has a reader that
            ' does nothing, so it counts as a known label.
            _labelReaders.TryGetValue(label, reader)
            ' The returned setter reads the shared field when it runs, not when the table was
            ' built, so values land in whatever dictionary was last assigned to the field, e.g. by
            ' Renew. Run the matching clear first: the "UnitID" reader appends, so a second load
            ' would duplicate ids, while keyed readers overwrite and keep the last value of a
            ' repeated key. CBool, CInt and Date.Parse throw on text they cannot convert.
            Return reader
        End Function
#End Region

    End Class

End Module
