' Turns a two-letter code into a single byte for other frm_Start code, through one private
' function in this part of the form class. Twenty codes get distinct values from 65 to 84, and
' twenty-nine more get distinct values from 97 to 125. A long list of further codes all share 126,
' and any string not listed, including an empty one, gets 33. The method keeps no state and
' touches no other member, so callers can use it at any time and in any order.
Imports System.Data.SqlClient
Imports INFITF
Imports System.Data.OleDb
Imports GemBox.Spreadsheet
Imports Microsoft.Office.Interop
Imports excel = Microsoft.Office.Interop.Excel
Imports MSVisio
Imports System.Runtime.InteropServices.Marshal
Imports stdole
Partial Public Class frm_Start
    Inherits Form

    ''' <summary>
    ''' Gets its result by matching the whole string against literal Case labels. No trimming or
    ''' case folding is done, so "de" or "DE " falls through to 33 unless the project's Option
    ''' Compare setting makes string comparison case-insensitive. Every result is 33 or a value from
    ''' 65–84 or 97–126. Only the 49 codes in the first two groups can be told apart once converted;
    ''' all others collapse into 126 or 33.
    ''' </summary>
    Private Function ISOByte(ByVal ISOCode As String) As Byte
        ' Starts at 0, which is Nothing for a Byte. Every branch of the Select Case below, Case
        ' Else included, overwrites it, so 0 is never what gets returned.
        Dim varISOCode As Byte = Nothing


        ' Select Case tests the labels from top to bottom and runs only the first match. If a code
        ' were listed twice, its earlier value would win and the later label would be dead. Apart
        ' from that, label order has no effect on the result. A Nothing argument compares equal to
        ' an empty string here, matches no label and ends in Case Else.
        Select Case ISOCode
            ' The first group holds twenty codes numbered one apart in listed order, from LU at 65
            ' to NL at 84. For example, "DE" is the ninth label and gets 65 + 8 = 73. Every value
            ' in 65–84 is already taken, so a code added to this group needs a value that no other
            ' label uses.
            Case "LU"
                varISOCode = 65
            Case "AT"
                varISOCode = 66
            Case "IT"
                varISOCode = 67
            Case "ES"
                varISOCode = 68
            Case "US"
                varISOCode = 69
            Case "NZ"
                varISOCode = 70
            Case "CH"
                varISOCode = 71
            Case "BE"
                varISOCode = 72
            Case "DE"
                varISOCode = 73
            Case "IE"
                varISOCode = 74
            Case "FR"
                varISOCode = 75
            Case "SE"
                varISOCode = 76
            Case "GB"
                varISOCode = 77
            Case "CA"
                varISOCode = 78
            Case "ZA"
                varISOCode = 79
            Case "NO"
                varISOCode = 80
            Case "AU"
                varISOCode = 81
            Case "IN"
                varISOCode = 82
            Case "DK"
                varISOCode = 83
            Case "NL"
                varISOCode = 84
            ' The second group restarts at 97, leaving 85–96 unused, and runs one apart through
            ' twenty-nine codes to SI at 125. "CZ" gets 97, and "PL", the fifteenth label, gets 97
            ' + 14 = 111. The shared value 126 sits directly above this run.
            Case "CZ"
                varISOCode = 97
            Case "LV"
                varISOCode = 98
            Case "RU"
                varISOCode = 99
            Case "HU"
                varISOCode = 100
            Case "YU"
                varISOCode = 101
            Case "LT"
                varISOCode = 102
            Case "IS"
                varISOCode = 103
            Case "PT"
                varISOCode = 104
            Case "GR"
                varISOCode = 105
            Case "HR"
                varISOCode = 106
            Case "BY"
                varISOCode = 107
            Case "CY"
                varISOCode = 108
            Case "AM"
                varISOCode = 109
            Case "SM"
                varISOCode = 110
            Case "PL"
                varISOCode = 111
            Case "TR"
                varISOCode = 112
            Case "RO"
                varISOCode = 113
            Case "EE"
                varISOCode = 114
            Case "GE"
                varISOCode = 115
            Case "AD"
                varISOCode = 116
            Case "BA"
                varISOCode = 117
            Case "UA"
                varISOCode = 118
            Case "MC"
                varISOCode = 119
            Case "FI"
                varISOCode = 120
            Case "SK"
                varISOCode = 121
            Case "MK"
                varISOCode = 122
            Case "LI"
                varISOCode = 123
            Case "BG"
                varISOCode = 124
            Case "SI"
                varISOCode = 125
            ' From here down, every listed code returns the same 126. A caller can tell that such
            ' a code was recognised, but not which one it was; "AZ", "JP" and "CK" all give 126.
            ' To give one of these codes its own value, move its label out of this block into one
            ' of the groups above.
            Case "AZ"
                varISOCode = 126
            Case "BZ"
                varISOCode = 126
            Case "DZ"
                varISOCode = 126
            Case "KZ"
                varISOCode = 126
            Case "MZ"
                varISOCode = 126
            Case "RW"
                varISOCode = 126
            Case "TW"
                varISOCode = 126
            Case "ZW"
                varISOCode = 126
            Case "BV"
                varISOCode = 126
            Case "CV"
                varISOCode = 126
            Case "MV"
                varISOCode = 126
            Case "SV"
                varISOCode = 126
            Case "TV"
                varISOCode = 126
            Case "CU"
                varISOCode = 126
            Case "GU"
                varISOCode = 126
            Case "MU"
                varISOCode = 126
            Case "NU"
                varISOCode = 126
            Case "VU"
                varISOCode = 126
            Case "BT"
                varISOCode = 126
            Case "ET"
                varISOCode = 126
            Case "GT"
                varISOCode = 126
            Case "HT"
                varISOCode = 126
            Case "MT"
                varISOCode = 126
            Case "ST"
                varISOCode = 126
            Case "TT"
                varISOCode = 126
            Case "YT"
                varISOCode = 126
            Case "AS"
                varISOCode = 126
            Case "BS"
                varISOCode = 126
            Case "GS"
                varISOCode = 126
            Case "LS"
                varISOCode = 126
            Case "MS"
                varISOCode = 126
            Case "WS"
                varISOCode = 126
            Case "AR"
                varISOCode = 126
            Case "BR"
                varISOCode = 126
            Case "CR"
                varISOCode = 126
            Case "ER"
                varISOCode = 126
            Case "IR"
                varISOCode = 126
            Case "KR"
                varISOCode = 126
            Case "LR"
                varISOCode = 126
            Case "MR"
                varISOCode = 126
            Case "FK"
                varISOCode = 126
            Case "HK"
                varISOCode = 126
            Case "LK"
                varISOCode = 126
            Case "PK"
                varISOCode = 126
            Case "TK"
                varISOCode = 126
            Case "BJ"
                varISOCode = 126
            Case "DJ"
                varISOCode = 126
            Case "FJ"
                varISOCode = 126
            Case "SJ"
                varISOCode = 126
            Case "TJ"
                varISOCode = 126
            Case "AI"
                varISOCode = 126
            Case "BI"
                varISOCode = 126
            Case "CI"
                varISOCode = 126
            Case "GI"
                varISOCode = 126
            Case "KI"
                varISOCode = 126
            Case "NI"
                varISOCode = 126
            Case "VI"
                varISOCode = 126
            Case "BH"
                varISOCode = 126
            Case "EH"
                varISOCode = 126
            Case "GH"
                varISOCode = 126
            Case "KH"
                varISOCode = 126
            Case "MH"
                varISOCode = 126
            Case "PH"
                varISOCode = 126
            Case "SH"
                varISOCode = 126
            Case "TH"
                varISOCode = 126
            Case "AG"
                varISOCode = 126
            Case "CG"
                varISOCode = 126
            Case "EG"
                varISOCode = 126
            Case "KG"
                varISOCode = 126
            Case "MG"
                varISOCode = 126
            Case "NG"
                varISOCode = 126
            Case "PG"
                varISOCode = 126
            Case "SG"
                varISOCode = 126
            Case "TG"
                varISOCode = 126
            Case "UG"
                varISOCode = 126
            Case "VG"
                varISOCode = 126
            Case "AF"
                varISOCode = 126
            Case "BF"
                varISOCode = 126
            Case "CF"
                varISOCode = 126
            Case "GF"
                varISOCode = 126
            Case "NF"
                varISOCode = 126
            Case "PF"
                varISOCode = 126
            Case "TF"
                varISOCode = 126
            Case "WF"
                varISOCode = 126
            Case "AE"
                varISOCode = 126
            Case "KE"
                varISOCode = 126
            Case "NE"
                varISOCode = 126
            Case "PE"
                varISOCode = 126
            Case "RE"
                varISOCode = 126
            Case "VE"
                varISOCode = 126
            Case "YE"
                varISOCode = 126
            Case "BD"
                varISOCode = 126
            Case "CD"
                varISOCode = 126
            Case "GD"
                varISOCode = 126
            Case "ID"
                varISOCode = 126
            Case "MD"
                varISOCode = 126
            Case "SD"
                varISOCode = 126
            Case "TD"
                varISOCode = 126
            Case "CC"
                varISOCode = 126
            Case "EC"
                varISOCode = 126
            Case "LC"
                varISOCode = 126
            Case "NC"
                varISOCode = 126
            Case "SC"
                varISOCode = 126
            Case "TC"
                varISOCode = 126
            Case "BB"
                varISOCode = 126
            Case "LB"
                varISOCode = 126
            Case "SB"
                varISOCode = 126
            Case "GA"
                varISOCode = 126
            Case "LA"
                varISOCode = 126
            Case "MA"
                varISOCode = 126
            Case "NA"
                varISOCode = 126
            Case "PA"
                varISOCode = 126
            Case "QA"
                varISOCode = 126
            Case "SA"
                varISOCode = 126
            ' Labels in this block are mostly grouped by their second letter, but the grouping is
            ' not strict: a second run of Z codes starts here, after the A codes. Search the whole
            ' Select Case for a code before adding it, because a second label for the same code
            ' would never be reached.
            Case "SZ"
                varISOCode = 126
            Case "TZ"
                varISOCode = 126
            Case "UZ"
                varISOCode = 126
            Case "GY"
                varISOCode = 126
            Case "KY"
                varISOCode = 126
            Case "LY"
                varISOCode = 126
            Case "MY"
                varISOCode = 126
            Case "PY"
                varISOCode = 126
            Case "SY"
                varISOCode = 126
            Case "UY"
                varISOCode = 126
            Case "CX"
                varISOCode = 126
            Case "MX"
                varISOCode = 126
            Case "AW"
                varISOCode = 126
            Case "BW"
                varISOCode = 126
            Case "GW"
                varISOCode = 126
            Case "KW"
                varISOCode = 126
            Case "MW"
                varISOCode = 126
            Case "PW"
                varISOCode = 126
            Case "PR"
                varISOCode = 126
            Case "SR"
                varISOCode = 126
            Case "AQ"
                varISOCode = 126
            Case "GQ"
                varISOCode = 126
            Case "IQ"
                varISOCode = 126
            Case "MQ"
                varISOCode = 126
            Case "GP"
                varISOCode = 126
            Case "JP"
                varISOCode = 126
            Case "KP"
                varISOCode = 126
            Case "MP"
                varISOCode = 126
            Case "NP"
                varISOCode = 126
            Case "TP"
                varISOCode = 126
            Case "AO"
                varISOCode = 126
            Case "BO"
                varISOCode = 126
            Case "CO"
                varISOCode = 126
            Case "DO"
                varISOCode = 126
            Case "FO"
                varISOCode = 126
            Case "IO"
                varISOCode = 126
            Case "JO"
                varISOCode = 126
            Case "MO"
                varISOCode = 126
            Case "SO"
                varISOCode = 126
            Case "TO"
                varISOCode = 126
            Case "AN"
                varISOCode = 126
            Case "BN"
                varISOCode = 126
            Case "CN"
                varISOCode = 126
            Case "GN"
                varISOCode = 126
            Case "HN"
                varISOCode = 126
            Case "KN"
                varISOCode = 126
            Case "MN"
                varISOCode = 126
            Case "PN"
                varISOCode = 126
            Case "SN"
                varISOCode = 126
            Case "TN"
                varISOCode = 126
            Case "VN"
                varISOCode = 126
            Case "BM"
                varISOCode = 126
            Case "CM"
                varISOCode = 126
            Case "DM"
                varISOCode = 126
            Case "FM"
                varISOCode = 126
            Case "GM"
                varISOCode = 126
            Case "HM"
                varISOCode = 126
            Case "JM"
                varISOCode = 126
            Case "KM"
                varISOCode = 126
            Case "MM"
                varISOCode = 126
            Case "OM"
                varISOCode = 126
            Case "PM"
                varISOCode = 126
            Case "TM"
                varISOCode = 126
            Case "UM"
                varISOCode = 126
            Case "ZM"
                varISOCode = 126
            Case "AL"
                varISOCode = 126
            Case "CL"
                varISOCode = 126
            Case "GL"
                varISOCode = 126
            Case "IL"
                varISOCode = 126
            Case "ML"
                varISOCode = 126
            Case "SL"
                varISOCode = 126
            Case "CK"
                varISOCode = 126
            ' Anything not listed above returns 33. Examples are "XX", a three-letter string,
            ' lowercase "de" under binary comparison, or an empty string. No listed code maps to
            ' 33, so a caller can compare against it to detect an unrecognised code.
            Case Else
                varISOCode = 33
        End Select
        ' The byte is returned as set, and no exception is raised for unknown input. The 33 from
        ' Case Else is therefore the only signal that the code matched nothing.
        Return varISOCode
    End Function
End Class
