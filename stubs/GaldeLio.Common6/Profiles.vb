' Stand-in for GaldeLio.Common6's Profiles (the GaldeLio library can't be had): the profile folders the programs use.
Imports System.Globalization
Imports System.Reflection

Partial Public Class Profiles

  ''' <summary>Where a settings profile keeps its files.</summary>
  Public Shared Function GetProfileDirectory(profileName As String) As String
    Return IO.Path.Combine(ProfilesRoot, profileName)
  End Function

  Public Shared ReadOnly Property ProfilesRoot As String
    Get
      Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GaldeLio", "Myriad v6", "Profiles")
    End Get
  End Property

  ''' <summary>True when more than one profile has been set up.</summary>
  Public Shared Function IsMultiProfilesEnabled() As Boolean
    Return IO.Directory.Exists(ProfilesRoot) AndAlso IO.Directory.GetDirectories(ProfilesRoot).Length > 1
  End Function

End Class
