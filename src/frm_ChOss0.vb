''' <summary>
''' Score sheet corrections. Works on the copy of the competition data in ChOss that
''' ChOssFormsPreProcess fills: names, race points and penalty points of any opened heat can be
''' corrected. A corrected stage is marked in ChOss.SavedUpdatesInUnit (1 sessions, 2 semi-final,
''' 3 finals) and a corrected final heat in ChOss.SavedUpdatesInFinal and ChOss.RecalcFinal; the
''' re-seed choice goes to ChOss.ReSeed. Returns OK when something was corrected, else Cancel.
''' </summary>
Public Class frm_ChOss0
    Inherits System.Windows.Forms.Form

    Private ReadOnly cbox_Heat As ComboBox
    Private ReadOnly chbox_ReSeed As CheckBox
    Private ReadOnly dgv_Heat As DataGridView
    ''' <summary>
    ''' Each entry holds a session in X and a heat in Y, at the same index as its item in cbox_Heat;
    ''' the handlers use the selected index to find which heat the grid shows.
    ''' </summary>
    Private ReadOnly _heats As New List(Of Point)
    ''' <summary>
    ''' Becomes True once any cell value has been written into ChOss; btn_Save_Click uses it to
    ''' choose between keeping the result and Cancel.
    ''' </summary>
    Private _changed As Boolean
    ''' <summary>
    ''' True while the grid is rebuilt, so that CellValueChanged neither writes the loaded values
    ''' back into ChOss nor marks them as corrected.
    ''' </summary>
    Private _loading As Boolean

    Public Sub New()
        InitDialog(Me, "Score Sheet Corrections")
        Place(Me, New Label, 12, 15, "Heat:")
        cbox_Heat = Place(Me, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}, 60, 12)
        chbox_ReSeed = Place(Me, New CheckBox, 380, 14, "Re-seed the next session")
        Dim lbl = PlaceText(Me, "Correct the name, the race points or the penalty points (PP) of a line. Name changes " _
                            & "apply to the unit everywhere. The results are recalculated when you press Save.", 12, 44, 760)
        dgv_Heat = Place(Me, New DataGridView With {.Size = New Size(760, 330), .AllowUserToAddRows = False, _
                                                    .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, _
                                                    .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.CellSelect}, _
                         12, lbl.Bottom + 6)
        AddHandler cbox_Heat.SelectedIndexChanged, AddressOf cbox_Heat_SelectedIndexChanged
        AddHandler dgv_Heat.CellValidating, AddressOf dgv_Heat_CellValidating
        AddHandler dgv_Heat.CellValueChanged, AddressOf dgv_Heat_CellValueChanged
        AddHandler AddOkCancel(Me, "Save").Click, AddressOf btn_Save_Click
    End Sub

    Private Sub frm_ChOss0_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        _changed = False
        ' The re-seed box is shown only in the Seeding draw mode, but its value is still taken
        ' from ChOss here and written back on Save.
        chbox_ReSeed.Checked = ChOss.ReSeed
        chbox_ReSeed.Visible = (ChOss.DrawMode = "Seeding")
        ' Only heats that have been opened hold results.
        For s As Integer = 1 To Comp.TotNumSessions
            For h As Integer = 1 To ChOss.NumHeats(s)
                If ChOss.HS(s, h) <> HeatStatus.NotOpenedYet Then
                    _heats.Add(New Point(s, h))
                    cbox_Heat.Items.Add(Comp.HeatDesc(s, h, ChOss.NumHeats(s), True, True, True, False))
                End If
            Next
        Next
        ' Selecting the last opened heat raises SelectedIndexChanged, which fills the grid; if no
        ' heat has been opened, nothing is selected and the grid stays empty.
        If cbox_Heat.Items.Count > 0 Then cbox_Heat.SelectedIndex = cbox_Heat.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Columns: line, name, one per race (not with totals only, which keeps no race points), PP.
    ''' </summary>
    Private Sub cbox_Heat_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As Integer = _heats(cbox_Heat.SelectedIndex).X
        Dim h As Integer = _heats(cbox_Heat.SelectedIndex).Y
        ' With totals only, numRaces is 0, so the grid has just Line, Name and PP, and PP sits in
        ' column 2.
        Dim numRaces As Integer = If(Comp.TotalsOnly, 0, ChOss.NumRaces(s, h))
        _loading = True
        dgv_Heat.Columns.Clear()
        dgv_Heat.Columns.Add("Line", "Line")
        dgv_Heat.Columns.Add("Name", "Name")
        dgv_Heat.Columns(0).ReadOnly = True
        dgv_Heat.Columns(0).Width = 40
        dgv_Heat.Columns(1).Width = 220
        For r As Integer = 1 To numRaces
            dgv_Heat.Columns.Add("R" & r, "Race " & r)
            ' Race r goes in column r + 1, after Line and Name; for example, race 3 is in column
            ' 4, and CellValueChanged maps it back with ColumnIndex - 1.
            dgv_Heat.Columns(r + 1).ToolTipText = ChOss.Races(s, h, r)
            dgv_Heat.Columns(r + 1).Width = 55
        Next
        dgv_Heat.Columns.Add("PP", "PP")
        ' PP is always the last column, at numRaces + 2, which CellValueChanged recognises as
        ' Columns.Count - 1.
        dgv_Heat.Columns(numRaces + 2).Width = 50
        For Each c As DataGridViewColumn In dgv_Heat.Columns
            ' Sorting is turned off so that rows stay in line order; CellValueChanged relies on
            ' row index + 1 being the line number.
            c.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        For l As Integer = 1 To ChOss.NumLines(s, h)
            Dim cells As New List(Of Object) From {l, ChOss.UnitName(s, h, l)}
            For r As Integer = 1 To numRaces
                cells.Add(ChOss.RRE(s, h, r, l))
            Next
            cells.Add(ChOss.PP(s, h, l))
            dgv_Heat.Rows.Add(cells.ToArray())
            ' A line without a drawn unit has nothing to correct.
            Dim u As String = ChOss.Draw(s, h, l)
            ' A row is read-only when its draw entry is empty or "uTB".
            dgv_Heat.Rows(l - 1).ReadOnly = (u = "" OrElse u = "uTB")
        Next
        _loading = False
    End Sub

    Private Sub dgv_Heat_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs)
        Dim value As String = CStr(e.FormattedValue).Trim
        If e.ColumnIndex = 1 Then
            ' A name cannot be cleared; cancelling keeps the cell in edit mode until it holds a
            ' valid value.
            e.Cancel = (value = "")
        ElseIf e.ColumnIndex > 1 Then
            ' Race and PP cells accept an empty value or anything IsNumeric accepts; the Line
            ' column is read-only, so column 0 needs no test.
            e.Cancel = (value <> "" AndAlso Not IsNumeric(value))
        End If
        dgv_Heat.Rows(e.RowIndex).ErrorText = If(e.Cancel, "Please enter a name or a number.", "")
    End Sub

    ''' <summary>
    ''' Writes a corrected cell into ChOss at once and marks what must be recalculated.
    ''' </summary>
    Private Sub dgv_Heat_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If _loading OrElse e.RowIndex < 0 Then Exit Sub
        Dim s As Integer = _heats(cbox_Heat.SelectedIndex).X
        Dim h As Integer = _heats(cbox_Heat.SelectedIndex).Y
        Dim l As Integer = e.RowIndex + 1
        ' The value is stored as trimmed text, and an empty race or PP cell is stored as an empty
        ' string.
        Dim value As String = Trim(CStr(dgv_Heat.Rows(e.RowIndex).Cells(e.ColumnIndex).Value))
        _changed = True
        If e.ColumnIndex = 1 Then
            ' A name change returns before any stage is marked, so it sets only _changed and
            ' requests no recalculation.
            ChOss.UnitName(s, h, l) = value
            Exit Sub
        End If
        If e.ColumnIndex = dgv_Heat.Columns.Count - 1 Then
            ChOss.PP(s, h, l) = value
        Else
            ChOss.RRE(s, h, e.ColumnIndex - 1, l) = value
        End If
        ' The stage flag is index 1 for a session and 2 for a semi-final; anything else counts as
        ' a final and also marks final heat h for saving and recalculation.
        If Comp.isSession(s) Then
            ChOss.SavedUpdatesInUnit(1) = True
        ElseIf Comp.isSemiFinal(s) Then
            ChOss.SavedUpdatesInUnit(2) = True
        Else
            ChOss.SavedUpdatesInUnit(3) = True
            ChOss.SavedUpdatesInFinal(h) = True
            ChOss.RecalcFinal(h) = True
        End If
    End Sub

    Private Sub btn_Save_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' EndEdit commits the cell that is still being edited, so its validation and
        ' CellValueChanged run before _changed is read.
        dgv_Heat.EndEdit()
        ChOss.ReSeed = chbox_ReSeed.Checked
        ' When nothing was corrected, Cancel replaces the result the Save button would otherwise
        ' give.
        If Not _changed Then DialogResult = DialogResult.Cancel
    End Sub

End Class
