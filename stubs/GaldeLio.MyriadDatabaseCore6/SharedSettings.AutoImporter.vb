' Stand-in for GaldeLio's shared (per-profile) settings: kept as SharedSettings.json in the profile's
' local files folder; the members the AutoImporter calls.
Imports System.IO
Imports GaldeLio.Common6
Imports Newtonsoft.Json

Partial Public Class SharedSettings

  Public Enum LoadSettingsResultEnum
    Loaded
    NotFound
    Invalid
  End Enum

  <Flags>
  Public Enum LoadProfileReportingLevelFlags
    None = 0
    Dialog = 1
    All = 3
  End Enum

  Public Enum ValidateSettingsResponse
    NoIssues
    NoDatabaseFolder
  End Enum

  Public Shared ReadOnly Property SharedHkcuRegistryKeyBase As String = "Software\GaldeLio\Myriad 6"

  <JsonIgnore> Public Property ProfileName As String = ""
  <JsonIgnore> Public Property LocationId As Integer
  Public Property FileLocations As New FileLocationsClass

  Partial Public Class FileLocationsClass

    Public Enum LogPathTypeEnum
      Application
    End Enum

    ''' <summary>The database stand-in's connection string is the folder holding its databases.</summary>
    Public Property SqlConnectionSettings As New SqlConnectionSettings(
      Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Databases"))
    Public Property LogFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Logs")
    Public Property UseCustomDirectoryName As Boolean
    Public Property CustomDirectoryName As String = ""

    Public Function GetLogPath(pathType As LogPathTypeEnum) As String
      Return Path.Combine(LogFolder, pathType.ToString())
    End Function

  End Class

  Private Function SettingsFile() As String
    Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles", ProfileName, "SharedSettings.json")
  End Function

  Public Function LoadProfile(profileName As String, silent As Boolean, reporting As LoadProfileReportingLevelFlags) As LoadSettingsResultEnum
    Me.ProfileName = profileName
    If Not File.Exists(SettingsFile()) Then Return LoadSettingsResultEnum.NotFound
    Try
      JsonConvert.PopulateObject(File.ReadAllText(SettingsFile()), Me, New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace})
      Return If(ValidateSettings(LoadProfileReportingLevelFlags.None, True) = ValidateSettingsResponse.NoIssues, LoadSettingsResultEnum.Loaded, LoadSettingsResultEnum.Invalid)
    Catch ex As Exception
      ReportError($"loading the shared settings of profile '{profileName}'", ex, silent OrElse reporting = LoadProfileReportingLevelFlags.None)
      Return LoadSettingsResultEnum.Invalid
    End Try
  End Function

  Public Function SaveProfile() As Boolean
    Try
      Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile()))
      File.WriteAllText(SettingsFile(), JsonConvert.SerializeObject(Me, Formatting.Indented))
      Return True
    Catch ex As Exception
      ReportError($"saving the shared settings of profile '{ProfileName}'", ex, False)
      Return False
    End Try
  End Function

  ''' <summary>The settings need a databases folder (the stand-in's connection string).</summary>
  Public Function ValidateSettings(reporting As LoadProfileReportingLevelFlags, silent As Boolean) As ValidateSettingsResponse
    If String.IsNullOrWhiteSpace(FileLocations?.SqlConnectionSettings?.ConnectionString) Then
      Append("The shared settings name no databases folder.")
      Return ValidateSettingsResponse.NoDatabaseFolder
    End If
    Return ValidateSettingsResponse.NoIssues
  End Function

  Public Sub FillMetricsStatistics(properties As Dictionary(Of String, String))
    properties("UseCustomDirectoryName") = FileLocations.UseCustomDirectoryName.ToString()
  End Sub

End Class
