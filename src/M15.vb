''' <summary>
''' Texts of the main menu and the session and heat names.
''' </summary>
Partial Public Module M15

    'Caption of menu M3 by competition type
    Public txtComT031 As String = "Riders"
    Public txtComT032 As String = "Pairs"
    Public txtComT033 As String = "Teams"

    Public txtComT112 As String = "Heat"

    'Session names
    Public txtComT200 As String = "Session"
    Public txtComT201 As String = "Session 1"
    Public txtComT202 As String = "Session 2"
    Public txtComT203 As String = "Session 3"
    Public txtComT204 As String = "Session 4"
    Public txtComT205 As String = "Semi-Final"
    Public txtComT206 As String = "Final"
    Public txtComT207 As String = "First Double-Final"
    Public txtComT208 As String = "Second Double-Final"
    Public txtComT209 As String = "Double-Final"
    Public txtComT210 As String = "the Final"
    Public txtComT211 As String = "the Double-Final"
    Public txtComT212 As String = "the first Double-Final"
    Public txtComT213 As String = "the second Double-Final"
    Public txtComT214 As String = "the Semi-Final"

End Module
