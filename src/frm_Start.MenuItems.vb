' Keeps the main menu in step with the competition's state, and finds a competition file on disk
' by its CompID. UpdateMainMenuItems9 first disables the gated items. It then re-enables each one
' from Comp's saved-form and mandatory-data checks, relabels M3 by competition type and highlights
' the item for the active child form. Because it rebuilds every flag and colour each time, it can
' be called again after any change. xFindCompFileName scans the competition folder and compares a
' CompID with the start of each file name.
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports GemBox.Spreadsheet
Imports OfficeOpenXml
Imports OfficeOpenXml.Drawing.Chart


Partial Public Class frm_Start
    Inherits Form

    Public Sub UpdateMainMenuItems9()
        ' The checks below only ever set Enabled to True, so everything is switched off first; an
        ' item whose condition no longer holds stays disabled.
        F0.tsmi_M1.Enabled = False
        F0.tsmi_M1_Export.Enabled = False
        F0.M2.Enabled = False
        F0.M3.Enabled = False
        F0.M4.Enabled = False
        F0.M5.Enabled = False
        F0.M6.Enabled = False
        F0.M6.Enabled = False
        F0.tsmi_M6_Signs.Enabled = False
        F0.tsmi_M6_AP.Enabled = False
        F0.tsmi_M6_AR.Enabled = False

        If Frm(1, 1) IsNot Nothing Then F0.tsmi_M1.Enabled = True
        If Comp.FormIsSaved(1) AndAlso Comp.FormHasMandentoryData(1, 1) = True Then
            F0.M2.Enabled = True
            F0.M3.Enabled = True
            F0.tsmi_M1_Export.Enabled = True
        End If
        If Comp.FormIsSaved(3) AndAlso Comp.FormHasMandentoryData(1, 3) Then F0.M4.Enabled = True
        ' And binds tighter than AndAlso, so this reads (saved 2 And saved 4) AndAlso (data 2 And
        ' data 4). The mandatory-data checks run only when forms 2 and 4 are both saved.
        If Comp.FormIsSaved(2) And Comp.FormIsSaved(4) AndAlso
            Comp.FormHasMandentoryData(1, 2) And Comp.FormHasMandentoryData(1, 4) Then F0.M5.Enabled = True
        If Comp.FormIsSaved(3) AndAlso Comp.FormHasMandentoryData(1, 3) Then F0.tsmi_M6_Signs.Enabled = True

        If Comp.FormIsSaved(5) Then F0.tsmi_M6_AP.Enabled = True
        If Comp.FormIsSaved(5) Then F0.tsmi_M6_AR.Enabled = True

        ' M6 follows tsmi_M6_Signs, tsmi_M6_AP and tsmi_M6_AR, so these three must be settled
        ' before this test.
        If F0.tsmi_M6_Signs.Enabled Or F0.tsmi_M6_AP.Enabled Or F0.tsmi_M6_AR.Enabled Then
            F0.M6.Enabled = True
        End If

            ' Any type other than Ind, Pair or Team leaves M3's text as it was.
            Select Case Comp.Type
                Case "Ind"
                    F0.M3.Text = "Riders"
                Case "Pair"
                    F0.M3.Text = "Pairs"
                Case "Team"
                    F0.M3.Text = "Teams"
            End Select

        With F0
            ' All six colours are reset before one is highlighted, so the previously active item
            ' loses its highlight.
            .tsmi_M1.BackColor = spMenuStripBackColor
            .M2.BackColor = spMenuStripBackColor
            .M3.BackColor = spMenuStripBackColor
            .M4.BackColor = spMenuStripBackColor
            .M5.BackColor = spMenuStripBackColor
            .M6.BackColor = spMenuStripBackColor

            If .ActiveMdiChild IsNot Nothing Then
                ' Numbers 6, 7 and 8 all highlight M6. Any other value shows a message and leaves
                ' every item at the default colour.
                Select Case sp_ActiveFormNum
                    Case 1
                        .tsmi_M1.BackColor = spActiveTSMIBackColor
                    Case 2
                        .M2.BackColor = spActiveTSMIBackColor
                    Case 3
                        .M3.BackColor = spActiveTSMIBackColor
                    Case 4
                        .M4.BackColor = spActiveTSMIBackColor
                    Case 5
                        .M5.BackColor = spActiveTSMIBackColor
                    Case 6
                        .M6.BackColor = spActiveTSMIBackColor
                    Case 7
                        .M6.BackColor = spActiveTSMIBackColor
                    Case 8
                        .M6.BackColor = spActiveTSMIBackColor
                    Case Else
                        MsgBox("Invalid value in UpdateMenuItems: " & sp_ActiveFormNum)
                End Select
            End If
        End With
    End Sub

    Private Function xFindCompFileName(ByVal CompID As String) As String ' V2.c.1
        ' Finds the Competition FileName with the CompID = "CompID" if it exists in the Competitions subfolder
        Dim FileNameHit As String
        Dim nC As Integer
        Dim FileList() As String
        Dim [iF] As Integer


        Try
            ' If the folder cannot be read, control jumps to ExitSub and FileNameHit is returned
            ' unassigned, that is Nothing.
            FileList = System.IO.Directory.GetFiles(spCompFolder)
        Catch ex As Exception ' Any.Exception
            MsgBox("Unable to read any Competitions!")
            GoTo ExitSub
        End Try

        For [iF] = 0 To FileList.Length - 1
            ' Left takes at most 21 characters, so a 21-character CompID matches any file name
            ' that begins with it, and the rest of the name is ignored.
            If CompID = (Strings.Left(FindFileName(FileList([iF]), False), 21)) Then
                ' Each match overwrites FileNameHit, so with several matches the last one in
                ' GetFiles order is returned.
                nC = nC + 1
                FileNameHit = FindFileName(FileList([iF]), False)
            End If
        Next

        ' With no match the user is told and Nothing is returned.
        If nC = 0 Then MessageBox.Show("Could not find Competition with CompID = " & CompID & "!", "Competition not found",
                                       MessageBoxButtons.OK, MessageBoxIcon.Information)
        If nC > 1 Then MessageBox.Show("WARNING!! More than one Competition with CompID = " _
         & CompID & " was found! Last one used", "Multiple Competitions found", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ' The result is logged only while sp_FormsTest is on.
        If sp_FormsTest = True Then LogActiveSub2(MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                  MethodBase.GetCurrentMethod.Name, False, "", True, FileNameHit)
ExitSub:
        Return FileNameHit
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Application.Exit()
    End Sub

    Private Sub TestToolStripMenuItem1_Click(sender As Object, e As EventArgs)

        MsgBox("Running TestIntegrity1()")
    End Sub

End Class
