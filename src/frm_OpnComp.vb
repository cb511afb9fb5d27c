''' <summary>
''' Lists the competitions of spCompFolder. OK returns the chosen competition's CompID in
''' AccessibleName with DialogResult.OK.
''' </summary>
Public Class frm_OpnComp
    Inherits Form

    ''' <summary>
    ''' Ascending sorting orders the rows by the first column's text, the competition name, rather
    ''' than by file order. Only one row can be selected, and btn_OK_Click reads that row at index
    ''' 0.
    ''' </summary>
    Private ReadOnly lv_Comps As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False,
                                                    .HideSelection = False, .Sorting = SortOrder.Ascending}

    Public Sub New()
        Text = "Open Competition"
        ClientSize = New Size(620, 400)
        StartPosition = FormStartPosition.CenterParent
        lv_Comps.SetBounds(12, 12, 596, 336)
        lv_Comps.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lv_Comps.Columns.Add("Name", 280)
        lv_Comps.Columns.Add("Place", 180)
        lv_Comps.Columns.Add("Date", 120)
        Dim sCompID, sCompName, sCompLocation, sCompDateString As String
        ' Each .dat file in spCompFolder becomes one row. SplitCompFileName2 fills the four
        ' strings from the file path, and the CompID stays hidden in the row's Tag.
        For Each pFile As String In IO.Directory.GetFiles(spCompFolder, "*.dat")
            SplitCompFileName2(pFile, sCompID, sCompName, sCompLocation, sCompDateString)
            lv_Comps.Items.Add(New ListViewItem({sCompName, sCompLocation, sCompDateString}) With {.Tag = sCompID})
        Next

        Dim btn_OK As New Button With {.Text = "OK", .Location = New Point(452, 360), .Size = New Size(75, 28)}
        Dim btn_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel,
                                           .Location = New Point(533, 360), .Size = New Size(75, 28)}
        btn_OK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btn_Cancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        AddHandler btn_OK.Click, AddressOf btn_OK_Click
        ' A double-click on a row runs the same handler as OK, so both ways of choosing return the
        ' CompID the same way.
        AddHandler lv_Comps.DoubleClick, AddressOf btn_OK_Click
        Controls.AddRange({lv_Comps, btn_OK, btn_Cancel})
        AcceptButton = btn_OK
        CancelButton = btn_Cancel
    End Sub

    Private Sub btn_OK_Click(sender As Object, e As EventArgs)
        ' With no row selected, OK does nothing and the dialog stays open. OK has no DialogResult
        ' of its own, so only a real choice closes the form.
        If lv_Comps.SelectedItems.Count = 0 Then Exit Sub
        AccessibleName = CStr(lv_Comps.SelectedItems(0).Tag)
        DialogResult = DialogResult.OK
    End Sub

End Class
