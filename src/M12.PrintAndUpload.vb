''' <summary>
''' Global values of the PDF prints (A4 page layout, header and footer) and of the uploads to the
''' results server.
''' </summary>
Partial Public Module M12

    'Printing: all sizes in points (1/72 inch). The margin is kept on every side of the page.
    Public spPaperMargin As Integer = 30
    Public spPaperLogoSize As Integer = 55
    Public spPaperHeaderHeight As Integer = 95
    Public spPaperFooterHeight As Integer = 25
    Public spPaperFontSizePlaceDate As Single = 14
    Public spPaperFontSizeDocType As Single = 18
    Public spPaperFontSizeFooter As Single = 9
    'The full name of the file printed last
    Public spFullPrintName As String

    'Results server: the uploads go to spFtpPathResults & GP_Country & "/" & competition ID & "/"
    Public GP_Country As String = ""
    Public spFtpPathResults As String = My.Settings.FtpRoot & "Results/"

End Module
