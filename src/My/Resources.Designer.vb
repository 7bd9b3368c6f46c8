Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("PrinterUtility.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The help icon of each settings row; a blank placeholder image.
        ''' </summary>
        Friend ReadOnly Property helpMe() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("helpMe"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
