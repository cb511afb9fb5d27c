''' <summary>
''' Text forms of the status enums as the competition file holds them (the member name), and the
''' reverse conversions used when the file is read back.
''' </summary>
Partial Public Module M4

    Public Function HS2String(ByVal hs As HeatStatus) As String
        Return hs.ToString()
    End Function

    Public Function RS2String(ByVal rs As RaceStatus) As String
        Return rs.ToString()
    End Function

    Public Function TBS2String(ByVal tbs As TBStatus) As String
        Return tbs.ToString()
    End Function

    ''' <summary>
    ''' Text that names no member throws ArgumentException, so a damaged file fails to read.
    ''' </summary>
    Public Function String2HS(ByVal text As String) As HeatStatus
        Return CType([Enum].Parse(GetType(HeatStatus), text), HeatStatus)
    End Function

    Public Function String2RS(ByVal text As String) As RaceStatus
        Return CType([Enum].Parse(GetType(RaceStatus), text), RaceStatus)
    End Function

    Public Function String2TBS(ByVal text As String) As TBStatus
        Return CType([Enum].Parse(GetType(TBStatus), text), TBStatus)
    End Function

End Module
