' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' a DAB multiplex server taking the service's dynamic label text.
Namespace OCP.Outputs

  Public Class DABOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.Dab)
    End Sub

    Public Property Host As String = ""
    Public Property Port As Integer
    Public Property ServiceName As String = ""

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      ValidateHostPort(Host, Port)
      If String.IsNullOrWhiteSpace(ServiceName) Then Throw New ArgumentException("A service name is required.")
    End Sub

  End Class

End Namespace
