Partial Public Module M12

    ''' <summary>
    ''' The competition as the versions before 460x held it in arrays (session, heat, race, line;
    ''' unit number, rider). Comp.ConvertToNewClass copies it into the Comp class.
    ''' </summary>
    Public Structure CompetitionData
        'Form 1
        Public CompID As String
        Public CompName As String
        Public CompPlace As String
        Public CompDate As String
        Public OneDayComp As Boolean
        Public CompStartDate As Date
        Public CompEndDate As Date
        Public CompType As String
        Public NumSessions As Integer
        Public NumSemiFinals As Integer
        Public NumFinals As Integer
        Public UseMultiLguPrints As Boolean
        Public UpperLeftLogo As String
        Public UpperRightLogo As String
        'Form 2
        Public SpecifyRacesIndividualy As Boolean
        Public MaxNumRaces As Integer
        Public RaceType As String
        Public NumRaces() As Integer
        Public Races(,) As String
        Public AfinalOnly(,) As Boolean
        Public NumTBRaces As Integer
        Public TB_Race() As String
        Public UseSwapRacesInEvenHeats As Boolean
        Public SwapRacesInThisSession() As Boolean
        'Form 3
        Public UseNationalFlags As Boolean
        Public NumTPI As Integer
        ''' <summary>
        ''' Each name on this line and the next is a one-index String array, because the As clause
        ''' covers the whole list.
        ''' </summary>
        Public IndRider(), IndColour(), IndAge(), IndPony(), IndPhone(), IndEmail() As String
        Public IndGuardianName(), IndGuardianPhone(), IndGuardianEmail(), IndAddInfo() As String
        Public PairName(), PairColour(), PairAddInfo() As String
        ''' <summary>
        ''' These two-index arrays follow the summary's order of unit number, then rider.
        ''' </summary>
        Public PairRider(,), PairAge(,), PairPony(,), PairPhone(,), PairEmail(,) As String
        Public PairGuardianName(,), PairGuardianPhone(,), PairGuardianEmail(,) As String
        Public TeamName(), TeamColour(), TeamAddInfo() As String
        Public TeamRider(,), TeamAge(,), TeamPony(,), TeamPhone(,), TeamEmail(,) As String
        Public TeamGuardianName(,), TeamGuardianPhone(,), TeamGuardianEmail(,) As String
        'Form 4
        Public NumHeats() As Integer
        Public NumLines(,) As Integer
        Public MaxNumLines As Integer
        Public DrawMode As String
        Public IMGADrawPartsDone As Integer
        Public DrawNumber(,,) As Integer
        Public DrawName(,,) As String
        Public ArenaPartyType() As String
        Public AssistantRefereesType() As String
        'Form 5
        Public OssStatus As Integer
        Public OssNumHeats() As Integer
        Public OsxAdvancedRacesMode() As Boolean
        Public OsxNumRaces(,) As Integer
        Public OssNumLines(,) As Integer
        ''' <summary>
        ''' A new array's elements are 0, which reads as HeatStatus.NotOpenedYet. This is the same
        ''' default ChOss.HS returns for a heat never set.
        ''' </summary>
        Public OssHS(,) As HeatStatus
        Public OssUsePP(,) As Boolean
        Public OssRaces(,) As String
        ''' <summary>
        ''' OsxRaces takes three indices, like ChOss.Races(s, h, r), while OssRaces above takes two.
        ''' </summary>
        Public OsxRaces(,,) As String
        ''' <summary>
        ''' Elements start at 0, which is RaceStatus.NotOpenedYet, the value ChOss.RS gives for a
        ''' missing key.
        ''' </summary>
        Public OssRS(,,) As RaceStatus
        ''' <summary>
        ''' All seven are three-index String arrays: session, heat, line. Here each line holds its
        ''' own value. ChOss.PP, Total, CF, GT and Pos instead store one value per unit and session,
        ''' so a unit drawn into two heats of a session shares it.
        ''' </summary>
        Public OssDraw(,,), OssPP(,,), OssTRRE(,,), OssTotal(,,), OssCF(,,), OssGT(,,), OssPos(,,) As String
        ''' <summary>
        ''' The indices are session, heat, race and line. ChOss.RRE and RRS take the same numbers
        ''' but file the value under the unit drawn into line l.
        ''' </summary>
        Public OssRRE(,,,), OssRRS(,,,) As String
        Public OssTPIName() As String
        Public TB1_Exists As Boolean
        ''' <summary>
        ''' A new structure leaves this at 0, which is neither TBStatus.Active nor TBStatus.Closed.
        ''' TB2_Status below starts the same way.
        ''' </summary>
        Public TB1_Status As TBStatus
        Public TB1_NumGroups As Integer
        Public TB1_NumTPIinGroups() As Integer
        Public TB1_GroupDescription(), TB1_StartLowestFinal() As String
        Public TB1_Processed() As Boolean
        Public TB1_Pos(,), TB1_Name(,) As String
        Public TB2_Exists As Boolean
        Public TB2_Status As TBStatus
        Public TB2_NumGroups As Integer
        Public TB2_NumTPIinGroups() As Integer
        Public TB2_GroupDescription(), TB2_StartLowestFinal() As String
        Public TB2_Processed() As Boolean
        Public TB2_Pos(,), TB2_Name(,) As String
        ''' <summary>
        ''' Here TBeFPos and TBeFGroup take two indices. In ChOss, TBeF takes one number, and
        ''' TBeFPos and TBeFGroup are keyed by unit ID alone.
        ''' </summary>
        Public TBeF() As Boolean
        Public TBeFPos(,), TBeFGroup(,) As String
        Public SesPreResCreated As Integer
        ''' <summary>
        ''' On this line and the next three, every name takes the type of the As clause at the end
        ''' of its line.
        ''' </summary>
        Public OSSTestMode, OSSAutoUploadMode, AssistLiveStream As Boolean
        Public SFPopMethod As Integer
        Public OSSCountBack, CFtoFinals, PosMode, TotalsOnly, LowerFinals As Boolean
        Public NumUpperFinals, NumLowerFinals, B_FinalNum As Integer
        Public OSSTPIIDType As Integer
        Public OSSTPIHatColName(), OSSTPIHatColShortCode(), OSSTPICustomID() As String
        ''' <summary>
        ''' A new array holds Color.Empty in each element, the value spPreDefHatColSeqColour keeps
        ''' at its unused index 0.
        ''' </summary>
        Public OSSTPIHatColor() As Drawing.Color
        Public DefaultStartWeekday() As String
        Public DefaultStartTime() As Date
        Public DefaultArena() As String
        Public HeatStartWeekday(,) As String
        Public HeatStartTime(,) As Date
        Public HeatArena(,) As String
        Public NumRaceNameOverrides As Integer
    End Structure

    ''' <summary>
    ''' Only CC(1) is used; frm_Start reallocates it for every competition it opens or creates.
    ''' </summary>
    Public CC() As CompetitionData

End Module
