''' <summary>
''' Child window of the main window for the competition (menu Competition, slot 1).
''' </summary>
Public Class frm_Comp
    Inherits Form

    Public Sub New()
        Text = sp_CompDisplayName
    End Sub

End Class
