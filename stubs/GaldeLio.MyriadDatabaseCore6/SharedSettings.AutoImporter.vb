' Stand-in for GaldeLio's shared (per-profile) settings: the members the AutoImporter calls.
Imports System.IO
Imports GaldeLio.Common6

Partial Public Class SharedSettings

  Public Property ProfileName As String = ""
  Public Property FileLocations As New FileLocationsClass

  Partial Public Class FileLocationsClass

    ''' <summary>The database stand-in's connection string is the folder holding its databases.</summary>
    Public Property SqlConnectionSettings As New SqlConnectionSettings(
      Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Databases"))

  End Class

End Class
