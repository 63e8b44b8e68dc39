Namespace My

    ''' <summary>
    ''' Settings can be reached as My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.mifare_one_demo.My.MySettings
            Get
                ' Every call returns the shared default settings object.
                Return Global.mifare_one_demo.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
