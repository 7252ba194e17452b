Namespace My.Resources
    ''' <summary>
    ''' The program's pictures, from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property KE4plus_small() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KE4plus_small"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
