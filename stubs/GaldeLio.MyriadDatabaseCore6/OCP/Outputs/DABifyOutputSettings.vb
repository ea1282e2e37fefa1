' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' a DABify service (address and station id).
Namespace OCP.Outputs

  Public Class DABifyOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.DABify)
    End Sub

    Public Property NetworkAddress As String = ""
    Public Property StationId As String = ""

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      If String.IsNullOrWhiteSpace(NetworkAddress) Then Throw New ArgumentException("A network address is required.")
      If String.IsNullOrWhiteSpace(StationId) Then Throw New ArgumentException("A station id is required.")
    End Sub

  End Class

End Namespace
