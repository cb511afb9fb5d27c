Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports GemBox.Spreadsheet

Partial Public Class frm_OSS
    Inherits System.Windows.Forms.Form

#Region "Print All"
    Private Sub Print_All_Summerings_Kolonner(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal S As Integer, ByVal X As Integer, ByVal L As Integer, ByVal R As Integer, ByVal I As Integer, ByVal useColor As Boolean, ByVal Text1 As String, ByVal Text2 As String)
        Dim xlRange As ExcelRange
        Dim C As Integer = R * 2

        Dim Col As Integer = 2 + C + I

        ' The header is one cell at row X. For example, R=3 and I=1 gives column 2+6+1 = 9. Thin
        ' borders are set on every side before the medium outline is drawn, and the column is
        ' narrowed to width 6.
        xlRange = xlWS.Cells(X, 2 + C + I, X + 0, 2 + C + I)
        With xlRange
            .Style.Border.Left.Style = ExcelBorderStyle.Thin
            .Style.Border.Right.Style = ExcelBorderStyle.Thin
            .Style.Border.Top.Style = ExcelBorderStyle.Thin
            .Style.Border.Bottom.Style = ExcelBorderStyle.Thin
            .Style.Border.BorderAround(ExcelBorderStyle.Medium)
            .Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
            xlWS.Column(2 + C + I).Width = 6
            .Style.Font.Size = 8
            .Style.WrapText = True
        End With
        xlRange = xlWS.Cells(X, 2 + C + I, X, 2 + C + I)
        xlRange.Value = Text1

        xlRange = xlWS.Cells(X + 1, 2 + C + I, X + L + 0, 2 + C + I)

        ' Body styling is applied only when L is above 1, so a single body row keeps its default
        ' style.
        If L > 1 Then xlRange.Style.Border.Left.Style = ExcelBorderStyle.Thin
        If L > 1 Then xlRange.Style.Border.Right.Style = ExcelBorderStyle.Thin
        If L > 1 Then xlRange.Style.Border.Top.Style = ExcelBorderStyle.Thin
        If L > 1 Then xlRange.Style.Border.Bottom.Style = ExcelBorderStyle.Thin
        If L > 1 Then xlRange.Style.Border.BorderAround(ExcelBorderStyle.Medium)
        If L > 1 Then xlRange.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center
        If L > 1 Then xlWS.Column(2 + C + I).Width = 6
        If L > 1 Then xlRange.Style.Font.Size = 8
        ' The light blue fill is added only when useColor is set and L is above 1.
        If L > 1 Then If useColor Then xlRange.Style.Fill.PatternType = ExcelFillStyle.Solid
        If L > 1 Then If useColor Then xlRange.Style.Fill.BackgroundColor.SetColor(System.Drawing.Color.LightBlue)
    End Sub

    Private Sub Print_All_Summerings_Results(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal X As Integer, ByVal S As Integer, ByVal H As Integer, ByVal R As Integer, ByVal L As Integer, ByVal I As Integer, ByVal ValueType As String)
        Dim xlRange As ExcelRange
        Dim C As Integer = R * 2
        ' Row X+rowIndex takes entry rowIndex from M3b.Comp, for rowIndex from 1 to L. A ValueType
        ' outside the five listed cases writes nothing.
        For rowIndex As Integer = 1 To L
            xlRange = xlWS.Cells(X + 0 + rowIndex, C + 2 + I, X + 0 + rowIndex, C + 2 + I)
            Select Case ValueType
                Case "PP"
                    ' An empty entry leaves the cell blank. Any other entry is stored as a Single
                    ' through CSng, which throws if the text is not numeric.
                    If M3b.Comp.OssPP(S, H, rowIndex) <> "" Then xlRange.Value = CSng(M3b.Comp.OssPP(S, H, rowIndex))
                Case "Tot"
                    If M3b.Comp.OssTotal(S, H, rowIndex) <> "" Then xlRange.Value = CSng(M3b.Comp.OssTotal(S, H, rowIndex))
                Case "CF"
                    If M3b.Comp.OssCF(S, H, rowIndex) <> "" Then xlRange.Value = CSng(M3b.Comp.OssCF(S, H, rowIndex))
                Case "GT"
                    If M3b.Comp.OssGT(S, H, rowIndex) <> "" Then xlRange.Value = CSng(M3b.Comp.OssGT(S, H, rowIndex))
                Case "Pos"
                    If M3b.Comp.OssPos(S, H, rowIndex) <> "" Then xlRange.Value = CSng(M3b.Comp.OssPos(S, H, rowIndex))
            End Select
        Next
    End Sub

    Private Sub Print_All_Merge_Race_Columns(ByVal xlWS As OfficeOpenXml.ExcelWorksheet, ByVal S As Integer, ByVal R As Integer, ByVal X As Integer, ByVal L As Integer)
        Dim xlRange As ExcelRange
        ' Merges the cells in columns 2+R and 3+R on row X. For example, R=4 merges columns 6 and
        ' 7.
        xlRange = xlWS.Cells(X, 2 + R, X, 2 + R + 1)
        xlRange.Merge = True
    End Sub
    Private Sub btn_PrintPSSAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintPSSAll.Click
        CommenPrintPaperScoreSheet("All Sessions and Finals")
        ' Only this handler and the Including Results handler call CreateJSON after printing. This
        ' one passes False, and the other passes True.
        CreateJSON(False)
    End Sub
    Private Sub btn_PrintPSSSemiFinalsOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintPSSSemiFinalsOnly.Click
        CommenPrintPaperScoreSheet("SemiFinals Only")
    End Sub
    Private Sub btn_PrintPSSFinalsOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintPSSFinalsOnly.Click
        CommenPrintPaperScoreSheet("Finals Only")
    End Sub
    Private Sub btn_PrintAllResultsPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_PrintAllResultsPDF.Click
        CommenPrintPaperScoreSheet("Including Results")
        CreateJSON(True)
    End Sub

#End Region
End Class
