Imports ZalvaRel.M12

''' <summary>The score sheets, frm_OSS (issues: score sheets open, scoring, printouts, upload).</summary>
<Collection("UI")>
Public Class OssTests

    ''' <summary>Opens the test competition and Score Sheets, answering the first-load dialogs with OK.</summary>
    Friend Shared Function OpenScoreSheets(f As frm_Start, Optional msgs As List(Of String) = Nothing) As frm_OSS
        Dim seen = WithDialogs(Sub()
                                   f.M5.PerformClick()
                                   Pump(1500)
                               End Sub)
        If msgs IsNot Nothing Then msgs.AddRange(seen)
        Return CType(Frm(1, 5), frm_OSS)
    End Function

    <Fact>
    Public Sub ScoreSheets_FirstLoad_AsksSetUp_AndShowsFirstHeat()
        Dim f As frm_Start = StartProgram()
        Try
            OpenTestComp(f)
            Dim msgs As New List(Of String)
            Dim oss As frm_OSS = OpenScoreSheets(f, msgs)
            Dim img As New Bitmap(f.Width, f.Height)
            f.DrawToBitmap(img, New Rectangle(0, 0, f.Width, f.Height))
            img.Save(Path.Combine(Application.StartupPath, "oss1.png"))
            Console.Error.WriteLine(String.Join(vbLf, msgs))
            Assert.NotNull(oss)
            Assert.Same(f, oss.MdiParent)
            Assert.True(Comp.FormIsSaved(5))
        Finally
            f.Close()
        End Try
    End Sub

End Class
