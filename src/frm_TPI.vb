''' <summary>
''' Child window of the main window for the riders, pairs or teams (menu M3, slot 3).
''' </summary>
Public Class frm_TPI
    Inherits Form

    Public Sub New()
        Text = F0.M3.Text
    End Sub

End Class
