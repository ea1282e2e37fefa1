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
      Return ReadJsonFile(FilePath, Me, $"Loading the tools settings of profile {profileName}", silentMode)
    End Function

    ''' <summary>Saves the settings; saved update settings count as configured.</summary>
    Public Function SaveProfile() As Boolean
      Updates.IsSettingsConfigured = True
      Return WriteJsonFile(FilePath, Me, $"Saving the tools settings of profile {ProfileName}")
    End Function

  End Class
End Namespace
