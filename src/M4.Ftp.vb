''' <summary>
''' Uploads to the results server over FTP. Every file of a competition goes to the folder
''' spFtpPathResults, then the country, then the competition ID. A failed upload is reported
''' through the return value or the ByRef status, never thrown.
''' </summary>
Partial Public Module M4

    ''' <summary>
    ''' The text as UTF-8 bytes, the form in which the web files are uploaded.
    ''' </summary>
    Public Function String2ByteArray(ByVal text As String) As Byte()
        If text Is Nothing Then text = ""
        Return System.Text.Encoding.UTF8.GetBytes(text)
    End Function

    ''' <summary>
    ''' The competition info of the web (CompInfo.txt), one value a CrLf line: the format number,
    ''' program version, ID, name, place, date, type, country and the numbers of sessions,
    ''' semi-finals and finals.
    ''' </summary>
    Public Function CreateWebCompInfo(ByVal format As Integer) As String
        Dim pLines() As String = {CStr(format), sp_thisGP_VersionReleaseFix, Comp.ID, Comp.Name, Comp.Location, Comp.Duration,
                                  Comp.Type, GP_Country, CStr(Comp.NumSessions), CStr(Comp.NumSemiFinals), CStr(Comp.NumFinals)}
        Return String.Join(vbCrLf, pLines) & vbCrLf
    End Function

    Private Function FtpCompFolder(ByVal country As String, ByVal compID As String) As String
        Return spFtpPathResults & country & "/" & compID & "/"
    End Function

    Private Function FtpRequest(ByVal url As String, ByVal method As String) As Net.FtpWebRequest
        Dim pRequest As Net.FtpWebRequest = DirectCast(Net.WebRequest.Create(url), Net.FtpWebRequest)
        pRequest.Credentials = New Net.NetworkCredential(spFtpSite, spFtpPwdEncrypted)
        pRequest.Method = method
        pRequest.UseBinary = True
        pRequest.UsePassive = True
        pRequest.KeepAlive = False
        pRequest.Timeout = 20000
        Return pRequest
    End Function

    Private Sub FtpPut(ByVal url As String, ByVal data() As Byte)
        Dim pRequest As Net.FtpWebRequest = FtpRequest(url, Net.WebRequestMethods.Ftp.UploadFile)
        pRequest.ContentLength = data.Length
        Using pStream As IO.Stream = pRequest.GetRequestStream()
            pStream.Write(data, 0, data.Length)
        End Using
        pRequest.GetResponse().Close()
    End Sub

    ''' <summary>
    ''' Creates the results folder, the country folder and the competition folder. A folder that
    ''' exists already answers with an error, which is ignored.
    ''' </summary>
    Private Sub FtpMakeFolders(ByVal country As String, ByVal compID As String)
        For Each pUrl As String In {spFtpPathResults, spFtpPathResults & country & "/", FtpCompFolder(country, compID)}
            Try
                FtpRequest(pUrl, Net.WebRequestMethods.Ftp.MakeDirectory).GetResponse().Close()
            Catch ex As Net.WebException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uploads the competition info, the report (reportType.txt) and, unless pdfFile is "NoPdfFile",
    ''' the file pdfFile of the print folder. Tries up to attempts times; False when all failed,
    ''' which userMsg also shows in a message box.
    ''' </summary>
    Public Function FtpUpload(ByVal userMsg As Boolean, ByVal attempts As Integer, ByVal country As String, ByVal compID As String,
                              ByVal compInfo() As Byte, ByVal fileBuffer() As Byte, ByVal pdfFile As String, ByVal reportType As String) As Boolean
        Dim pFolder As String = FtpCompFolder(country, compID)
        Dim pError As String = ""
        For pTry As Integer = 1 To Math.Max(1, attempts)
            Try
                FtpMakeFolders(country, compID)
                FtpPut(pFolder & "CompInfo.txt", compInfo)
                FtpPut(pFolder & reportType & ".txt", fileBuffer)
                If pdfFile <> "NoPdfFile" Then FtpPut(pFolder & pdfFile, IO.File.ReadAllBytes(spFullPrintFolderName & pdfFile))
                Return True
            Catch ex As Exception
                pError = ex.Message
            End Try
        Next
        If userMsg Then MsgBox("The upload to the results server failed: " & pError)
        Return False
    End Function

    ''' <summary>
    ''' Uploads buffer as reportType.txt to the competition's folder, creating the folder when the
    ''' first try fails. failed tells the outcome, and statusLog gets a line about it.
    ''' </summary>
    Private Sub FtpUploadReport(ByVal country As String, ByVal compID As String, ByVal buffer() As Byte, ByVal reportType As String,
                                ByRef failed As Boolean, ByRef statusLog As String)
        Dim pUrl As String = FtpCompFolder(country, compID) & reportType & ".txt"
        Try
            Try
                FtpPut(pUrl, buffer)
            Catch ex As Net.WebException
                FtpMakeFolders(country, compID)
                FtpPut(pUrl, buffer)
            End Try
            failed = False
            statusLog &= reportType & ".txt was uploaded to " & pUrl & vbCrLf
        Catch ex As Exception
            failed = True
            statusLog &= reportType & ".txt was not uploaded: " & ex.Message & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the last heat or live stream report; uploadFailed is True when it did not succeed.
    ''' </summary>
    Public Sub UploadLastHeat(ByVal country As String, ByVal compID As String, ByVal buffer() As Byte, ByVal reportType As String,
                              ByRef uploadFailed As Boolean, ByRef statusLog As String)
        FtpUploadReport(country, compID, buffer, reportType, uploadFailed, statusLog)
    End Sub

    ''' <summary>
    ''' Uploads the status of the wide screen ("1" heat, "0" break); uploadFailed as UploadLastHeat.
    ''' </summary>
    Public Sub UpdateWideScreen(ByVal country As String, ByVal compID As String, ByVal buffer() As Byte, ByVal reportType As String,
                                ByRef uploadFailed As Boolean, ByRef statusLog As String)
        FtpUploadReport(country, compID, buffer, reportType, uploadFailed, statusLog)
    End Sub

    ''' <summary>
    ''' Uploads the detailed results as reportName.txt; updateRequired stays True when it failed.
    ''' </summary>
    Public Sub UpdateDetailedResults(ByVal country As String, ByVal compID As String, ByVal buffer() As Byte, ByVal reportName As String,
                                     ByRef updateRequired As Boolean, ByRef statusLog As String)
        FtpUploadReport(country, compID, buffer, reportName, updateRequired, statusLog)
    End Sub

End Module
