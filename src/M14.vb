''' <summary>
''' Enumerations shared by the competition data (Comp, ChOss) and the score sheet form.
''' </summary>
Public Module M14

    Public Enum HeatStatus
        NotOpenedYet = 0
        Active = 1
        Closed = 2
        ClosedSorted = 3
    End Enum

    Public Enum RaceStatus
        NotOpenedYet = 0
        Open = 1
        Closed = 2
    End Enum

    Public Enum TBStatus
        Active = 1
        Closed = 2
    End Enum

    ' S1 first session, S234 later sessions, SF semi-final, FS the only final, F1 and F2 a double final.
    Public Enum SessionType
        S1
        S234
        SF
        FS
        F1
        F2
    End Enum

    Public Enum LayoutForm3
        [Default] = 0
    End Enum

    ''' <summary>
    ''' The score sheets of a competition held as arrays (session, heat, race, line), used while
    ''' a score sheet is transferred.
    ''' </summary>
    Public Structure OnlineScoreSheet
        Public Status As Integer
        Public NumHeats() As Integer
        Public xNumRaces(,) As Integer
        Public NumLines(,) As Integer
        Public HS(,) As HeatStatus
        Public RS(,,) As RaceStatus
        Public xRaces(,,) As String
        Public NumTPI() As Integer
        Public Draw(,,) As String
        Public RRE(,,,) As String
        Public TRRE(,,) As String
        Public RRS(,,,) As String
        Public UsePP(,) As Boolean
        Public PP(,,) As String
        Public Total(,,) As String
        Public CF(,,) As String
        Public GT(,,) As String
        Public Pos(,,) As String
        Public NewUnitID() As String
        Public NewUnitName() As String
        Public TBeF() As Boolean
        Public TBeFPos(,) As String
        Public TBeFGroup(,) As String
    End Structure

    ''' <summary>
    ''' The heat handed to bgw_UploadLastRace.
    ''' </summary>
    Public Class ArgumentType
        Public _S As Integer
        Public _H As Integer
    End Class

    ''' <summary>
    ''' The status handed to bgw_UpdateWideScreen: True while a heat is on, False in a break.
    ''' </summary>
    Public Class WSArguments
        Public HeatInProgress As Boolean
    End Class

    ''' <summary>
    ''' The heat handed to bgw_UpdateDetailedResults.
    ''' </summary>
    Public Class DetailedResultsArgs
        Public ThisSession As Integer
        Public ThisHeat As Integer
    End Class

    ''' <summary>
    ''' Resolves every font family of the PDF prints to DejaVu Sans (Debian package fonts-dejavu-core).
    ''' Without its files it returns Nothing, and PDFsharp uses GlobalFontSettings.FallbackFontResolver.
    ''' </summary>
    Public Class PaperFontResolver
        Implements PdfSharp.Fonts.IFontResolver

        Private Const FontFolder As String = "/usr/share/fonts/truetype/dejavu/"

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            ' The faces are DejaVuSans, DejaVuSans-Bold, DejaVuSans-Oblique and DejaVuSans-BoldOblique.
            Dim pFace As String = "DejaVuSans" & If(bold Or italic, "-", "") & If(bold, "Bold", "") & If(italic, "Oblique", "")
            If Not IO.File.Exists(FontFolder & pFace & ".ttf") Then Return Nothing
            Return New PdfSharp.Fonts.FontResolverInfo(pFace)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            Return IO.File.ReadAllBytes(FontFolder & faceName & ".ttf")
        End Function
    End Class

    ''' <summary>
    ''' How the semi-final heats are filled (Comp.SFPopMethod, stored as its number).
    ''' </summary>
    Public Enum SFPopulationMethod
        Seeding = 0
        Draw = 1
    End Enum

End Module
