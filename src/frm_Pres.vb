''' <summary>
''' Presents the results of a heat after its last completed race: every line with its points in
''' that race and its total, ranked by total (equal totals share a position). The arrays are
''' indexed 1 to numLines.
''' </summary>
Public Class frm_Pres
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal raceHeading As String, ByVal unitNames() As String, ByVal raceMarks() As Double, _
                   ByVal totalMarks() As Double, ByVal numLines As Integer)
        InitDialog(Me, "View Results")
        Dim lbl = Place(Me, New Label With {.Font = New Font(Font.FontFamily, 16.0!, FontStyle.Bold)}, 12, 12, raceHeading)
        Dim lv As New ListView With {.View = View.Details, .FullRowSelect = True, .GridLines = True, _
                                     .HeaderStyle = ColumnHeaderStyle.Nonclickable, _
                                     .Font = New Font(Font.FontFamily, 14.0!), .Size = New Size(640, 60 + 30 * numLines)}
        lv.Columns.Add("Pos", 70, HorizontalAlignment.Center)
        lv.Columns.Add("Name", 350)
        lv.Columns.Add("Race", 100, HorizontalAlignment.Right)
        lv.Columns.Add("Total", 100, HorizontalAlignment.Right)
        Dim order = Enumerable.Range(1, numLines).OrderByDescending(Function(l) totalMarks(l)).ToList()
        For i As Integer = 0 To order.Count - 1
            Dim l As Integer = order(i)
            ' A line tied with the one above takes the same position.
            Dim pos As Integer = i + 1
            Do While pos > 1 AndAlso totalMarks(order(pos - 2)) = totalMarks(l)
                pos -= 1
            Loop
            lv.Items.Add(New ListViewItem(New String() {CStr(pos), unitNames(l), CStr(raceMarks(l)), CStr(totalMarks(l))}))
        Next
        Place(Me, lv, 12, lbl.Bottom + 12)
        AddOkCancel(Me, "Close", Nothing)
    End Sub

End Class
