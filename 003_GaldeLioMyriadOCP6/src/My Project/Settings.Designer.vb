'------------------------------------------------------------------------------
' Strongly typed access to Settings.settings (the form the settings generator writes).
'------------------------------------------------------------------------------
Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property LastVersionInformationDateUtc() As Date
            Get
                Return CType(Me("LastVersionInformationDateUtc"), Date)
            End Get
            Set(value As Date)
                Me("LastVersionInformationDateUtc") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowTrayPopup() As Boolean
            Get
                Return CType(Me("ShowTrayPopup"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ShowTrayPopup") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.GaldeLio.MyriadOCP6.My.MySettings
            Get
                Return Global.GaldeLio.MyriadOCP6.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
