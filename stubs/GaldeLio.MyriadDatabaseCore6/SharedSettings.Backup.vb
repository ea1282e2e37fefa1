Imports System.IO
' Stand-in for GaldeLio.MyriadDatabaseCore6's shared profile settings: a profile is a JSON file
' (<ProfilesFolder>\<name>.json) holding the folder the databases are kept in and the log folder.
Partial Public Class SharedSettings
  Public Enum LoadProfileReportingLevelFlags
    None = 0
    ALL = 1
  End Enum

  Public Shared Property ProfilesFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "GaldeLio", "Profiles")

  Public Property ProfileName As String
  Public Property FileLocations As New FileLocationsClass

  Private Class ProfileFile
    Public Property DatabasesFolder As String
    Public Property LoggingBasePath As String
  End Class

  ''' <summary>Reads the profile; a missing one gets folders next to the profiles folder. False when it had no file.</summary>
  Public Function LoadProfile(profileName As String, silent As Boolean, reporting As LoadProfileReportingLevelFlags) As Boolean
    Me.ProfileName = profileName
    Dim file = Path.Combine(ProfilesFolder, profileName & ".json")
    Dim data = If(IO.File.Exists(file), Newtonsoft.Json.JsonConvert.DeserializeObject(Of ProfileFile)(IO.File.ReadAllText(file)), New ProfileFile)
    Dim root = Path.GetDirectoryName(ProfilesFolder)
    FileLocations.SqlConnectionSettings = New Common6.SqlConnectionSettings(If(data.DatabasesFolder, Path.Combine(root, "Databases")))
    FileLocations.LoggingBasePath = If(data.LoggingBasePath, Path.Combine(root, "Logs"))
    Return IO.File.Exists(file)
  End Function

  Public Sub SaveProfile()
    Directory.CreateDirectory(ProfilesFolder)
    File.WriteAllText(Path.Combine(ProfilesFolder, ProfileName & ".json"), Newtonsoft.Json.JsonConvert.SerializeObject(New ProfileFile With {.DatabasesFolder = FileLocations.SqlConnectionSettings?.ConnectionString, .LoggingBasePath = FileLocations.LoggingBasePath}))
  End Sub
End Class
