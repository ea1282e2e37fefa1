' Stand-in for the Myriad playout tools' shared settings (update settings of the support programs):
' kept as ToolsSharedSettings.json in the profile's local files folder.
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Updates
Imports Newtonsoft.Json

Namespace Tools

  Partial Public Class ToolsSharedSettings

    Public Shared ReadOnly Property Current As New ToolsSharedSettings
    Public Shared ReadOnly Property SharedHkcuRegistryKey As String = "Software\GaldeLio\Myriad 6\Tools"

    <JsonIgnore> Public Property ProfileName As String = ""
    Public Property Updates As New UpdatesClass

    Partial Public Class UpdatesClass
      Public Property IsSettingsConfigured As Boolean
      Public Property Settings As New UpdateSettingsClass
    End Class

    Partial Public Class UpdateSettingsClass
      Public Property IsEnabled As Boolean = True
      Public Property IncludeAlpha As Boolean
      Public Property IncludeBeta As Boolean
      Public Property CheckFrequency As CheckFrequencyEnum = CheckFrequencyEnum.OnStartup

      ''' <summary>The appcast of the support programs for this installation id and track.</summary>
      Public Function GetAppCastUrl(installationId As String) As String
        Dim track = If(IncludeAlpha, "alpha", If(IncludeBeta, "beta", "release"))
        Return $"appcast-{track}.xml?id={installationId}"
      End Function

      Public Function GetCheckFrequencyInterval() As TimeSpan
        Return If(CheckFrequency = CheckFrequencyEnum.Weekly, TimeSpan.FromDays(7), TimeSpan.FromDays(1))
      End Function
    End Class

    Private Function SettingsFile() As String
      Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles", ProfileName, "ToolsSharedSettings.json")
    End Function

    Public Function LoadProfile(profileName As String, silent As Boolean) As Boolean
      Me.ProfileName = profileName
      Try
        If Not File.Exists(SettingsFile()) Then Return False
        JsonConvert.PopulateObject(File.ReadAllText(SettingsFile()), Me, New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace})
        Return True
      Catch ex As Exception
        ReportError($"loading the tools settings of profile '{profileName}'", ex, silent)
        Return False
      End Try
    End Function

    Public Function SaveProfile() As Boolean
      Try
        Updates.IsSettingsConfigured = True
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile()))
        File.WriteAllText(SettingsFile(), JsonConvert.SerializeObject(Me, Formatting.Indented))
        Return True
      Catch ex As Exception
        ReportError($"saving the tools settings of profile '{ProfileName}'", ex, False)
        Return False
      End Try
    End Function

  End Class

End Namespace
