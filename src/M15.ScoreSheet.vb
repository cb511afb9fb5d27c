''' <summary>
''' Texts of the score sheet form (frm_OSS).
''' </summary>
Partial Public Module M15

    'Common buttons
    Public txtComT001 As String = "Save"
    Public txtComT002 As String = "Close"
    Public txtComT004 As String = "Controls"
    Public txtComT012 As String = "Print"

    'Control panel: group boxes, buttons and check boxes
    Public txtF05T120 As String = "Semi-Final Population"
    Public txtF05T121 As String = "Seeding"
    Public txtF05T122 As String = "Draw"
    Public txtF05T130 As String = "Preliminary Results"
    Public txtF05T131 As String = "Upload Results"
    Public txtF05T140 As String = "Score Sheets"
    Public txtF05T141 As String = "All"
    Public txtF05T142 As String = "Semi-Finals"
    Public txtF05T143 As String = "Finals"
    Public txtF05T150 As String = "All Results"
    Public txtF05T151 As String = "PDF"
    Public txtF05T152 As String = "Excel"
    Public txtF05T160 As String = "Additional Heat Info"
    Public txtF05T161 As String = "Sessions"
    Public txtF05T162 As String = "Semi-Finals"
    Public txtF05T163 As String = "Finals"
    Public txtF05T200 As String = "Close Heat"
    Public txtF05T201 As String = "Delete All Results"
    Public txtF05T202 As String = "Test Upload"
    Public txtF05T203 As String = "Sort Heat"
    Public txtF05T205 As String = "Writers Help"
    Public txtF05T206 As String = "Hat Colours"
    Public txtF05T250 As String = "Penalty Points"
    Public txtF05T251 As String = "Test Mode"
    Public txtF05T252 As String = "Count Back"
    Public txtF05T253 As String = "Auto Save"
    Public txtF05T254 As String = "Auto Upload Current Heat"
    Public txtF05T255 As String = "Always Carry Forward"
    Public txtF05T256 As String = "Position Mode"

    'Score sheet column headings
    Public txtF05T301 As String = "Total"
    Public txtF05T302 As String = "Carried Forward"
    Public txtF05T303 As String = "Grand Total"
    Public txtF05T304 As String = "Position"

    'Heat status
    Public txtF05T311 As String = "Heat not opened yet"
    Public txtF05T312 As String = "Heat is open"
    Public txtF05T313 As String = "Heat is closed"
    Public txtF05T314 As String = "Heat is closed and sorted"

    'Score sheet buttons. T321 needs exactly one space and T322 two: each space starts a new line.
    Public txtF05T320 As String = "View Results"
    Public txtF05T321 As String = "Close Race"
    Public txtF05T322 As String = "Close All Races"
    Public txtF05T335 As String = "Fill 1 Race"
    Public txtF05T336 As String = "Fill All Races"

    'Heading of the ID column by ID type: names (riders, pairs, teams), riding colours, hat
    'colours, custom IDs
    Public txtF05T340 As String = "Riders"
    Public txtF05T341 As String = "Pairs"
    Public txtF05T342 As String = "Teams"
    Public txtF05T343 As String = "Riding Colours"
    Public txtF05T344 As String = "Hat Colours"
    Public txtF05T345 As String = "Custom IDs"

End Module
