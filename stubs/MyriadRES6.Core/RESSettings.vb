' Stand-in for GaldeLio.MyriadRemote6.Core's RESSettings (the remote edit engine's library can't be had):
' the Remote Edit Server's settings of a profile, kept as JSON in the profile's folder.
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Public Class RESSettings
  Inherits NotifyingSettings

  Public Shared ReadOnly Property DefaultStagingDirectory As String =
    IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad v6", "RES Staging")

  Public Class OpenApiSettings
    Inherits NotifyingSettings

    Private _IsEnabled As Boolean = False
    Public Property IsEnabled As Boolean
      Get
        Return _IsEnabled
      End Get
      Set(value As Boolean)
        SetField(_IsEnabled, value, NameOf(IsEnabled))
      End Set
    End Property

    Private _ReadKeyIsRequired As Boolean = False
    Public Property ReadKeyIsRequired As Boolean
      Get
        Return _ReadKeyIsRequired
      End Get
      Set(value As Boolean)
        SetField(_ReadKeyIsRequired, value, NameOf(ReadKeyIsRequired))
      End Set
    End Property

    Private _ReadKey As String = ""
    Public Property ReadKey As String
      Get
        Return _ReadKey
      End Get
      Set(value As String)
        SetField(_ReadKey, value, NameOf(ReadKey))
      End Set
    End Property

    Private _WriteKey As String = ""
    Public Property WriteKey As String
      Get
        Return _WriteKey
      End Get
      Set(value As String)
        SetField(_WriteKey, value, NameOf(WriteKey))
      End Set
    End Property

    ''' <summary>A random key of letters and digits.</summary>
    Public Shared Function GetRandomString(length As Integer) As String
      Const chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
      Dim bytes(length - 1) As Byte
      Using rng = RandomNumberGenerator.Create()
        rng.GetBytes(bytes)
      End Using
      Return New String(bytes.Select(Function(b) chars(b Mod chars.Length)).ToArray())
    End Function

  End Class

  Private _ShowStatusWindow As Boolean = True
  Public Property ShowStatusWindow As Boolean
    Get
      Return _ShowStatusWindow
    End Get
    Set(value As Boolean)
      SetField(_ShowStatusWindow, value, NameOf(ShowStatusWindow))
    End Set
  End Property

  Private _WebControlPort As Integer = 6007
  Public Property WebControlPort As Integer
    Get
      Return _WebControlPort
    End Get
    Set(value As Integer)
      SetField(_WebControlPort, value, NameOf(WebControlPort))
    End Set
  End Property

  Private _OpenTestWebControlPort As Boolean = False
  Public Property OpenTestWebControlPort As Boolean
    Get
      Return _OpenTestWebControlPort
    End Get
    Set(value As Boolean)
      SetField(_OpenTestWebControlPort, value, NameOf(OpenTestWebControlPort))
    End Set
  End Property

  Private _TestWebControlPort As Integer = 6008
  Public Property TestWebControlPort As Integer
    Get
      Return _TestWebControlPort
    End Get
    Set(value As Integer)
      SetField(_TestWebControlPort, value, NameOf(TestWebControlPort))
    End Set
  End Property

  Private _OpenApiSwaggerTestUrl As String = "http://localhost:6008/swagger"
  Public Property OpenApiSwaggerTestUrl As String
    Get
      Return _OpenApiSwaggerTestUrl
    End Get
    Set(value As String)
      SetField(_OpenApiSwaggerTestUrl, value, NameOf(OpenApiSwaggerTestUrl))
    End Set
  End Property

  Private _LoggingLevel As RemoteLogging.LoggingLevelEnum = RemoteLogging.LoggingLevelEnum.Normal
  Public Property LoggingLevel As RemoteLogging.LoggingLevelEnum
    Get
      Return _LoggingLevel
    End Get
    Set(value As RemoteLogging.LoggingLevelEnum)
      SetField(_LoggingLevel, value, NameOf(LoggingLevel))
    End Set
  End Property

  Private _MinimiseToTray As Boolean = True
  Public Property MinimiseToTray As Boolean
    Get
      Return _MinimiseToTray
    End Get
    Set(value As Boolean)
      SetField(_MinimiseToTray, value, NameOf(MinimiseToTray))
    End Set
  End Property

  Private _ProxyUsername As String = Nothing
  Public Property ProxyUsername As String
    Get
      Return _ProxyUsername
    End Get
    Set(value As String)
      SetField(_ProxyUsername, value, NameOf(ProxyUsername))
    End Set
  End Property

  Private _ProxyPassword As String = Nothing
  Public Property ProxyPassword As String
    Get
      Return _ProxyPassword
    End Get
    Set(value As String)
      SetField(_ProxyPassword, value, NameOf(ProxyPassword))
    End Set
  End Property

  Private _MonitorDns As String = Nothing
  Public Property MonitorDns As String
    Get
      Return _MonitorDns
    End Get
    Set(value As String)
      SetField(_MonitorDns, value, NameOf(MonitorDns))
    End Set
  End Property

  Private _SingleDatabaseName As String = Nothing
  Public Property SingleDatabaseName As String
    Get
      Return _SingleDatabaseName
    End Get
    Set(value As String)
      SetField(_SingleDatabaseName, value, NameOf(SingleDatabaseName))
    End Set
  End Property

  Private _UseNewsDatabase As Boolean = False
  Public Property UseNewsDatabase As Boolean
    Get
      Return _UseNewsDatabase
    End Get
    Set(value As Boolean)
      SetField(_UseNewsDatabase, value, NameOf(UseNewsDatabase))
    End Set
  End Property

  Private _NewsDatabaseName As String = Nothing
  Public Property NewsDatabaseName As String
    Get
      Return _NewsDatabaseName
    End Get
    Set(value As String)
      SetField(_NewsDatabaseName, value, NameOf(NewsDatabaseName))
    End Set
  End Property

  Private _IsLegacyNewsSEDatabase As Boolean = False
  Public Property IsLegacyNewsSEDatabase As Boolean
    Get
      Return _IsLegacyNewsSEDatabase
    End Get
    Set(value As Boolean)
      SetField(_IsLegacyNewsSEDatabase, value, NameOf(IsLegacyNewsSEDatabase))
    End Set
  End Property

  Private _StagingDirectory As String = DefaultStagingDirectory
  Public Property StagingDirectory As String
    Get
      Return _StagingDirectory
    End Get
    Set(value As String)
      SetField(_StagingDirectory, value, NameOf(StagingDirectory))
    End Set
  End Property

  Private _VoiceLinkProcessingIsEnabled As Boolean = False
  Public Property VoiceLinkProcessingIsEnabled As Boolean
    Get
      Return _VoiceLinkProcessingIsEnabled
    End Get
    Set(value As Boolean)
      SetField(_VoiceLinkProcessingIsEnabled, value, NameOf(VoiceLinkProcessingIsEnabled))
    End Set
  End Property

  Private _VoiceLinkProcessingFile As String = ""
  Public Property VoiceLinkProcessingFile As String
    Get
      Return _VoiceLinkProcessingFile
    End Get
    Set(value As String)
      SetField(_VoiceLinkProcessingFile, value, NameOf(VoiceLinkProcessingFile))
    End Set
  End Property

  Private _VoiceLinkProcessingArgs As String = ""
  Public Property VoiceLinkProcessingArgs As String
    Get
      Return _VoiceLinkProcessingArgs
    End Get
    Set(value As String)
      SetField(_VoiceLinkProcessingArgs, value, NameOf(VoiceLinkProcessingArgs))
    End Set
  End Property

  Private _NtpTimeServer As String = Nothing
  Public Property NtpTimeServer As String
    Get
      Return _NtpTimeServer
    End Get
    Set(value As String)
      SetField(_NtpTimeServer, value, NameOf(NtpTimeServer))
    End Set
  End Property

  Private _ExternalNotificationsIsForMe As Boolean = False
  Public Property ExternalNotificationsIsForMe As Boolean
    Get
      Return _ExternalNotificationsIsForMe
    End Get
    Set(value As Boolean)
      SetField(_ExternalNotificationsIsForMe, value, NameOf(ExternalNotificationsIsForMe))
    End Set
  End Property

  Private _BackupAwaitDownloadAfterFailedUpload As Boolean = False
  Public Property BackupAwaitDownloadAfterFailedUpload As Boolean
    Get
      Return _BackupAwaitDownloadAfterFailedUpload
    End Get
    Set(value As Boolean)
      SetField(_BackupAwaitDownloadAfterFailedUpload, value, NameOf(BackupAwaitDownloadAfterFailedUpload))
    End Set
  End Property

  Private _OpenApi As OpenApiSettings = New OpenApiSettings
  Public Property OpenApi As OpenApiSettings
    Get
      Return _OpenApi
    End Get
    Set(value As OpenApiSettings)
      SetField(_OpenApi, value, NameOf(OpenApi))
    End Set
  End Property

  <JsonIgnore>
  Public Property ProfileName As String

  Private ReadOnly Property FilePath As String
    Get
      Return IO.Path.Combine(GaldeLio.Common6.Profiles.GetProfileDirectory(ProfileName), "RESSettings.json")
    End Get
  End Property

  ''' <summary>Reads the profile's settings; False (defaults kept) when the profile has none or they can't be read.</summary>
  Public Function LoadProfile(profileName As String, silentMode As Boolean) As Boolean
    Me.ProfileName = profileName
    Return ReadJsonFile(FilePath, Me, $"Loading the Remote Edit Server settings of profile {profileName}", silentMode)
  End Function

  Public Function SaveProfile() As Boolean
    Return WriteJsonFile(FilePath, Me, $"Saving the Remote Edit Server settings of profile {ProfileName}")
  End Function

End Class
