' Stand-in for GaldeLio.MyriadPlayout6's tools shared settings (Myriad playout program): the
' profile the tools use, kept in ToolsSharedSettings.xml in the profile's folder.
Namespace Tools

  Partial Public Class ToolsSharedSettings

    Public Shared ReadOnly Property Current As New ToolsSharedSettings

    Public Property ProfileName As String = "Profile1"

    Private ReadOnly Property SettingsFile As String
      Get
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles", ProfileName, "ToolsSharedSettings.xml")
      End Get
    End Property

    Public Function LoadProfile(profileName As String, silentMode As Boolean) As Boolean
      Me.ProfileName = If(String.IsNullOrWhiteSpace(profileName), "Profile1", profileName)
      Return True
    End Function

    Public Function SaveProfile() As Boolean
      Try
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(SettingsFile))
        Call New XElement("toolsSharedSettings", New XElement("profileName", ProfileName)).Save(SettingsFile)
        Return True
      Catch ex As Exception
        GaldeLio.Common6.DebugCode.ReportError($"Saving {SettingsFile}", ex, True)
        Return False
      End Try
    End Function

  End Class

End Namespace
