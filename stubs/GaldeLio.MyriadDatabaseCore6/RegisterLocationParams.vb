' Stand-in for the database library's location registration: the members the AutoImporter calls.
Partial Public Class RegisterLocationParams

  Public Property MachineName As String
  Public Property SoftwareType As LocationInfo.SoftwareTypeEnum
  Public Property Version As String
  Public Property ProfileName As String

  Public Sub New()
  End Sub

  Public Sub New(machineName As String, softwareType As LocationInfo.SoftwareTypeEnum, version As String, station As Object, profileName As String)
    Me.MachineName = machineName
    Me.SoftwareType = softwareType
    Me.Version = version
    Me.ProfileName = profileName
  End Sub

End Class
