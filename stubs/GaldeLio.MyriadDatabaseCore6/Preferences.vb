' Stand-in for GaldeLio.MyriadDatabaseCore6's user Preferences: kept as JSON per login in the Users folder.
Imports GaldeLio.Common6
Imports Newtonsoft.Json

Partial Public Class Preferences

  Partial Public Class MediaItemsPreferences
    Public Property HomeItemMediaId As Integer
  End Class

  Partial Public Class GeneralPreferences
    Public Property HideOSWarningMessage As Boolean
  End Class

  Public Property MediaItems As New MediaItemsPreferences
  Public Property General As New GeneralPreferences

  ''' <summary>The login's preferences (defaults when it has none); Nothing when they can't be read.</summary>
  Public Shared Function LoadUserPreferences(loginName As String, usersFolder As String, silentMode As Boolean) As Preferences
    Try
      Dim file = IO.Path.Combine(usersFolder, $"{loginName}.preferences.json")
      If Not IO.File.Exists(file) Then Return New Preferences
      Return JsonConvert.DeserializeObject(Of Preferences)(IO.File.ReadAllText(file))
    Catch ex As Exception
      ReportError($"Loading the preferences of {loginName}", ex, silentMode)
      Return Nothing
    End Try
  End Function

  Public Sub SendPreferenceMetrics()
    Append($"Preferences: home media id {MediaItems.HomeItemMediaId}", DebugMode.Verbose, DebugIndent.None)
  End Sub

End Class
