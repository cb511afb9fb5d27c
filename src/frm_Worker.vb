''' <summary>
''' Child window of the main window for the arena party and the assistant referees (slots 7 and 8).
''' </summary>
Public Class frm_Worker
    Inherits Form

    Public Sub New()
        Text = "Workers"
    End Sub

End Class
