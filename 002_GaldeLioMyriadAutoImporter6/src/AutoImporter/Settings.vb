Imports System.IO
Imports GaldeLio.MyriadMediaEngineCore6
Imports Newtonsoft.Json

Namespace AutoImporter

  ''' <summary>
  ''' The AutoImporter's own settings of a profile, kept as AutoImporterSettings.json in the
  ''' profile's local files folder.
  ''' </summary>
  Public Class Settings

    <JsonIgnore> Public Property ProfileName As String = ""
    Public Property InitialDatabase As String = ""
    Public Property StartMinimized As Boolean
    Public Property MinimizeToSystemTray As Boolean

    Private Function SettingsFile() As String
      Return Path.Combine(MediaEngCoreShared.GetMyriadLocalFilesDirectory(ProfileName, MediaEngCoreShared.MyriadVersionEnum.Myriad6), "AutoImporterSettings.json")
    End Function

    ''' <summary>Returns False when the profile has no settings yet or they can't be read.</summary>
    Public Function LoadProfile(profileName As String, silent As Boolean) As Boolean
      Me.ProfileName = profileName
      Try
        If Not File.Exists(SettingsFile()) Then Return False
        JsonConvert.PopulateObject(File.ReadAllText(SettingsFile()), Me)
        Return True
      Catch ex As Exception
        ReportError($"loading the AutoImporter settings of profile '{profileName}'", ex, silent)
        Return False
      End Try
    End Function

    Public Function SaveProfile() As Boolean
      Try
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile()))
        File.WriteAllText(SettingsFile(), JsonConvert.SerializeObject(Me, Formatting.Indented))
        Return True
      Catch ex As Exception
        ReportError($"saving the AutoImporter settings of profile '{ProfileName}'", ex, False)
        Return False
      End Try
    End Function

  End Class

End Namespace
