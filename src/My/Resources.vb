Namespace My.Resources

    ''' <summary>
    ''' Images of the program. Feature_Graphic, the background of the main window, is a plain
    ''' placeholder.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private _featureGraphic As Global.System.Drawing.Bitmap

        Friend ReadOnly Property Feature_Graphic() As Global.System.Drawing.Bitmap
            Get
                If _featureGraphic Is Nothing Then
                    _featureGraphic = New Global.System.Drawing.Bitmap(1, 1)
                    _featureGraphic.SetPixel(0, 0, Global.System.Drawing.SystemColors.AppWorkspace)
                End If
                Return _featureGraphic
            End Get
        End Property

    End Module
End Namespace
