''' <summary>
''' Child window of the main window for the races (menu Races, slot 2).
''' </summary>
Public Class frm_Race
    Inherits Form

    Public Sub New()
        Text = "Races"
    End Sub

End Class
