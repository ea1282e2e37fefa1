' Stand-in for GaldeLio.MyriadDatabaseCore6's SharedSettings (the GaldeLio library can't be had): a
' profile's shared settings, kept as JSON in the profile's folder. The database replacement's data
' folder is the Data Source of FileLocations.SqlConnectionSettings.
Imports GaldeLio.Common6
Imports Newtonsoft.Json

Partial Public Class SharedSettings

  <Flags>
  Public Enum LoadProfileReportingLevelFlags
    None = 0
    Dialog = 1
    All = &HFFFF
  End Enum

  ''' <summary>The programs name the results differently: Loaded is Success, NotFound is SuccessCreatedNew
  ''' (defaults were written), Invalid is Failed.</summary>
  Public Enum LoadSettingsResultEnum
    Failed
    Success
    SuccessCreatedNew
    Loaded = Success
    NotFound = SuccessCreatedNew
    Invalid = Failed
  End Enum

  Public Enum ValidateSettingsResults
    Valid
    InvalidFileLocations
  End Enum

  ''' <summary>The same results under the names the AutoImporter compares with.</summary>
  Public Enum ValidateSettingsResponse
    NoIssues = ValidateSettingsResults.Valid
    InvalidFileLocations = ValidateSettingsResults.InvalidFileLocations
  End Enum

  ''' <summary>The same results under the names OCP compares with.</summary>
  Public Enum ValidationResult
    Success = ValidateSettingsResults.Valid
    Failed = ValidateSettingsResults.InvalidFileLocations
  End Enum

  Public Shared ReadOnly Property SharedHkcuRegistryKeyBase As String = "Software\GaldeLio\Myriad v6"

  Partial Public Class FileLocationsClass

    Public Enum LogPathTypeEnum
      SharedAppData
      Application
      GeneralLogging
    End Enum

    Public Property SqlConnectionSettings As New SqlConnectionSettings("")
    Public Property News As String
    Public Property Users As String
    Public Property Logs As String
    Public Property Data As String
    Public Property Social As String
    Public Property UseCustomDirectoryName As Boolean
    Public Property CustomDirectoryName As String

    Public Function GetLogPath(pathType As LogPathTypeEnum) As String
      Return IO.Path.Combine(Logs, pathType.ToString())
    End Function

    Friend Sub SetDefaults(profileFolder As String)
      Dim data = IO.Path.Combine(profileFolder, "Data")
      If String.IsNullOrWhiteSpace(SqlConnectionSettings?.ConnectionString) Then SqlConnectionSettings = New SqlConnectionSettings($"Data Source={data}")
      If String.IsNullOrWhiteSpace(News) Then News = IO.Path.Combine(profileFolder, "News")
      If String.IsNullOrWhiteSpace(Users) Then Users = IO.Path.Combine(profileFolder, "Users")
      If String.IsNullOrWhiteSpace(Logs) Then Logs = IO.Path.Combine(profileFolder, "Logs")
      If String.IsNullOrWhiteSpace(Data) Then Data = data
      If String.IsNullOrWhiteSpace(Social) Then Social = IO.Path.Combine(profileFolder, "Social")
    End Sub

  End Class

  <JsonIgnore>
  Public Property ProfileName As String
  <JsonIgnore>
  Public Property LocationId As Integer
  Public Property FileLocations As New FileLocationsClass

  Private ReadOnly Property FilePath As String
    Get
      Return IO.Path.Combine(Profiles.GetProfileDirectory(ProfileName), "SharedSettings.json")
    End Get
  End Property

  ''' <summary>Reads the profile's settings; a profile without them gets defaults, saved at once; an unreadable
  ''' file gives the default folders and Invalid (Failed).</summary>
  Public Function LoadProfile(profileName As String, readOnlyMode As Boolean, reporting As LoadProfileReportingLevelFlags) As LoadSettingsResultEnum
    Me.ProfileName = profileName
    Dim created = Not IO.File.Exists(FilePath)
    If Not created AndAlso Not ReadJsonFile(FilePath, Me, $"Loading shared settings of profile {profileName}", reporting = LoadProfileReportingLevelFlags.None) Then
      ' An unreadable file gives the defaults, as a missing one does, so the settings window can mend it.
      FileLocations = New FileLocationsClass
      FileLocations.SetDefaults(Profiles.GetProfileDirectory(profileName))
      Return LoadSettingsResultEnum.Failed
    End If
    FileLocations.SetDefaults(Profiles.GetProfileDirectory(profileName))
    If created AndAlso Not SaveProfile() Then Return LoadSettingsResultEnum.Failed
    Return If(created, LoadSettingsResultEnum.SuccessCreatedNew, LoadSettingsResultEnum.Success)
  End Function

  Public Function SaveProfile() As Boolean
    Return WriteJsonFile(FilePath, Me, $"Saving shared settings of profile {ProfileName}")
  End Function

  ''' <summary>The file locations must be full paths; with the dialog flag the user is told which one isn't.</summary>
  Public Function ValidateSettings(reporting As LoadProfileReportingLevelFlags, silentMode As Boolean) As ValidateSettingsResults
    Dim data = SqlConnectionSettings.GetDataFolder(FileLocations.SqlConnectionSettings?.ConnectionString)
    For Each folder In {(Name:="databases", Path:=data), (Name:="news", Path:=FileLocations.News), (Name:="users", Path:=FileLocations.Users)}
      If CheckDirectoryIsValid(folder.Path, True) = CheckDirectoryResultsEnum.InvalidPath Then
        ReportError("checking the shared settings", $"the {folder.Name} folder '{folder.Path}' is not a valid location: enter a full path.", silentMode OrElse Not reporting.HasFlag(LoadProfileReportingLevelFlags.Dialog))
        Return ValidateSettingsResults.InvalidFileLocations
      End If
    Next
    Return ValidateSettingsResults.Valid
  End Function

  Public Sub FillMetricsStatistics(properties As Dictionary(Of String, String))
    properties("UseCustomDirectoryName") = FileLocations.UseCustomDirectoryName.ToString()
  End Sub

End Class
