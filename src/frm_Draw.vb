''' <summary>
''' Child window of the main window for the draw (menu The Draw, slot 4).
''' </summary>
Public Class frm_Draw
    Inherits Form

    Public Sub New()
        Text = "The Draw"
    End Sub

End Class
