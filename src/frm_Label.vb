''' <summary>
''' Child window of the main window for the paddock and stable signs (slot 6).
''' </summary>
Public Class frm_Label
    Inherits Form

    Public Sub New()
        Text = "Paddock/Stable Signs"
    End Sub

End Class
