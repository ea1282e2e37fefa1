Namespace My

  ''' <summary>The user settings the program keeps between runs (My.Settings).</summary>
  Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default] As MySettings
      Get
        Return defaultInstance
      End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property UpgradeRequired As Boolean
      Get
        Return CType(Me("UpgradeRequired"), Boolean)
      End Get
      Set
        Me("UpgradeRequired") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property LastProfile As String
      Get
        Return CType(Me("LastProfile"), String)
      End Get
      Set
        Me("LastProfile") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property LastDatabase As String
      Get
        Return CType(Me("LastDatabase"), String)
      End Get
      Set
        Me("LastDatabase") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property SortGroupsAlphabetically As Boolean
      Get
        Return CType(Me("SortGroupsAlphabetically"), Boolean)
      End Get
      Set
        Me("SortGroupsAlphabetically") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property GroupByItemType As Boolean
      Get
        Return CType(Me("GroupByItemType"), Boolean)
      End Get
      Set
        Me("GroupByItemType") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property ShowTrayPopup As Boolean
      Get
        Return CType(Me("ShowTrayPopup"), Boolean)
      End Get
      Set
        Me("ShowTrayPopup") = Value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
    Public Property LastVersionInformationDateUtc As Date
      Get
        Return CType(Me("LastVersionInformationDateUtc"), Date)
      End Get
      Set
        Me("LastVersionInformationDateUtc") = Value
      End Set
    End Property

  End Class

  <HideModuleName>
  Friend Module MySettingsProperty

    Friend ReadOnly Property Settings As MySettings
      Get
        Return MySettings.Default
      End Get
    End Property

  End Module

End Namespace
