' Stand-in for GaldeLio.MyriadPlayout6's ToolsSharedSettings (the GaldeLio library can't be had): the
' support tools' shared settings of a profile (update settings), kept as JSON in the profile's folder.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadDatabaseCore6
Imports Newtonsoft.Json

Namespace Tools
  Partial Public Class ToolsSharedSettings

    Public Shared ReadOnly Property Current As New ToolsSharedSettings
    Public Shared ReadOnly Property SharedHkcuRegistryKey As String = "Software\GaldeLio\Tools\Myriad v6"

    <JsonIgnore>
    Public Property ProfileName As String
    Public Property Updates As New MyriadUpdateSettings

    Private ReadOnly Property FilePath As String
      Get
        Return IO.Path.Combine(Profiles.GetProfileDirectory(ProfileName), "ToolsSharedSettings.json")
      End Get
    End Property

    ''' <summary>Reads the profile's settings; True when they were there to read.</summary>
    Public Function LoadProfile(profileName As String, silentMode As Boolean) As Boolean
      Me.ProfileName = profileName
      Updates = New MyriadUpdateSettings
      Try
        If Not IO.File.Exists(FilePath) Then Return False
        JsonConvert.PopulateObject(IO.File.ReadAllText(FilePath), Me, New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace})
        Return True
      Catch ex As Exception
        ReportError($"Loading the tools settings of profile {profileName}", ex, silentMode)
        Return False
      End Try
    End Function

    ''' <summary>Saves the settings; saved update settings count as configured.</summary>
    Public Function SaveProfile() As Boolean
      Try
        Updates.IsSettingsConfigured = True
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FilePath))
        IO.File.WriteAllText(FilePath, JsonConvert.SerializeObject(Me, Formatting.Indented))
        Return True
      Catch ex As Exception
        ReportError($"Saving the tools settings of profile {ProfileName}", ex, False)
        Return False
      End Try
    End Function

  End Class
End Namespace
