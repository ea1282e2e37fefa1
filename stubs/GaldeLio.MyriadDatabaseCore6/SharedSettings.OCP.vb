' Stand-in for GaldeLio.MyriadDatabaseCore6's SharedSettings (a Myriad profile's shared settings):
' the profile name and its file locations, kept in SharedSettings.xml in the profile's folder under
' %LOCALAPPDATA%\GaldeLio\Myriad 6\Profiles\<profile>. The data location defaults to that folder's Data.
Imports System.IO

Partial Public Class SharedSettings

  <Flags>
  Public Enum LoadProfileReportingLevelFlags
    None = 0
    All = 1
  End Enum

  Public Enum ValidationResult
    Success
    Failed
  End Enum

  Public Shared ReadOnly SharedHkcuRegistryKeyBase As String = "SOFTWARE\GaldeLio\Profiles\(Shared)"

  Public Class FileLocationSettings
    Public Property Data As String = ""
    Public Property Social As String = ""
  End Class

  Public Property ProfileName As String = "Profile1"
  Public Property FileLocations As New FileLocationSettings

  Private ReadOnly Property SettingsFile As String
    Get
      Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles", ProfileName, "SharedSettings.xml")
    End Get
  End Property

  Public Function LoadProfile(profileName As String, silentMode As Boolean, reportingLevel As LoadProfileReportingLevelFlags) As Boolean
    Me.ProfileName = If(String.IsNullOrWhiteSpace(profileName), "Profile1", profileName)
    Dim folder = Path.GetDirectoryName(SettingsFile)
    FileLocations = New FileLocationSettings With {.Data = Path.Combine(folder, "Data"), .Social = Path.Combine(folder, "Social")}
    If Not File.Exists(SettingsFile) Then Return True
    Try
      Dim locations = XElement.Load(SettingsFile).Element("fileLocations")
      If Not String.IsNullOrWhiteSpace(locations?.Element("data")?.Value) Then FileLocations.Data = locations.Element("data").Value
      If Not String.IsNullOrWhiteSpace(locations?.Element("social")?.Value) Then FileLocations.Social = locations.Element("social").Value
      Return True
    Catch ex As Exception
      GaldeLio.Common6.DebugCode.ReportError($"Reading {SettingsFile}", ex, silentMode)
      Return False
    End Try
  End Function

  ''' <summary>Fails when a file location is empty.</summary>
  Public Function ValidateSettings(reportingLevel As LoadProfileReportingLevelFlags, silentMode As Boolean) As ValidationResult
    Return If(String.IsNullOrWhiteSpace(FileLocations.Data), ValidationResult.Failed, ValidationResult.Success)
  End Function

  Public Function SaveProfile() As Boolean
    Try
      Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
      Call New XElement("sharedSettings", New XElement("fileLocations", New XElement("data", FileLocations.Data), New XElement("social", FileLocations.Social))).Save(SettingsFile)
      Return True
    Catch ex As Exception
      GaldeLio.Common6.DebugCode.ReportError($"Saving {SettingsFile}", ex, False)
      Return False
    End Try
  End Function

End Class
