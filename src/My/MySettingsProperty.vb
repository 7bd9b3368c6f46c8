Namespace My
    ''' <summary>
    ''' HideModuleName lets code write My.Settings and reach MySettings.Default without naming this
    ''' module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.PrinterUtility.My.MySettings
            Get
                Return Global.PrinterUtility.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
