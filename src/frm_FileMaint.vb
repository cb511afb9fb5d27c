''' <summary>
''' Deletes files the user checks: kind 1 the competitions, kind 2 the race lists.
''' </summary>
Public Class frm_FileMaint
    Inherits Form

    Private ReadOnly _kind As Integer
    ''' <summary>
    ''' Full paths in the same order as the list items, so a checked index in clb_Files is also the
    ''' index of its file here. FillList refills both together to keep them aligned.
    ''' </summary>
    Private _files() As String
    Private ReadOnly clb_Files As New CheckedListBox With {.CheckOnClick = True}

    Public Sub New(ByVal kind As Integer)
        _kind = kind
        Text = If(kind = 1, "Delete Competitions", "Delete Race Lists")
        ClientSize = New Size(520, 400)
        StartPosition = FormStartPosition.CenterParent
        clb_Files.SetBounds(12, 12, 496, 336)
        clb_Files.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Dim btn_Delete As New Button With {.Text = "Delete", .Location = New Point(352, 360), .Size = New Size(75, 28)}
        Dim btn_Close As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel,
                                          .Location = New Point(433, 360), .Size = New Size(75, 28)}
        btn_Delete.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btn_Close.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        AddHandler btn_Delete.Click, AddressOf btn_Delete_Click
        Controls.AddRange({clb_Files, btn_Delete, btn_Close})
        CancelButton = btn_Close
        FillList()
    End Sub

    Private Sub FillList()
        Dim sCompID, sCompName, sCompLocation, sCompDateString As String
        ' Kind 1 reads the competition folder, and any other kind reads the race list folder.
        _files = IO.Directory.GetFiles(If(_kind = 1, spCompFolder, spRaceListFolder))
        clb_Files.Items.Clear()
        For Each pFile As String In _files
            If _kind = 1 Then
                ' Competition entries are shown as name, location and date, taken apart from the
                ' file name. The ID is not displayed.
                SplitCompFileName2(pFile, sCompID, sCompName, sCompLocation, sCompDateString)
                clb_Files.Items.Add(sCompName & ", " & sCompLocation & ", " & sCompDateString)
            Else
                clb_Files.Items.Add(FindFileName(pFile, False))
            End If
        Next
    End Sub

    Private Sub btn_Delete_Click(sender As Object, e As EventArgs)
        ' The checked indices are copied first, because FillList clears and rebuilds the items
        ' afterwards.
        Dim pChecked() As Integer = clb_Files.CheckedIndices.Cast(Of Integer).ToArray
        If pChecked.Length = 0 Then Exit Sub
        Dim pNames As String = String.Join(vbCrLf, pChecked.Select(Function(i) CStr(clb_Files.Items(i))))
        ' The second button, Cancel, is the default, so pressing Enter does not delete.
        If MessageBox.Show("Delete these files?" & vbCrLf & vbCrLf & pNames, Text, MessageBoxButtons.OKCancel,
                           MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.OK Then Exit Sub
        For Each i As Integer In pChecked
            ' Each file is deleted in its own Try, so one failure shows its message and the rest
            ' are still deleted.
            Try
                IO.File.Delete(_files(i))
            Catch ex As Exception
                MsgBox("Could not delete " & FindFileName(_files(i), False) & vbCrLf & vbCrLf & ex.Message)
            End Try
        Next
        ' The list is read again from the folder, so deleted files disappear and the indices line
        ' up with _files again.
        FillList()
    End Sub

End Class
