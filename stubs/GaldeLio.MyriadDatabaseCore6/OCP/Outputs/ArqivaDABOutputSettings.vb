' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' the Arqiva DAB gateways (DSGs) a station's text goes to.
Namespace OCP.Outputs

  Public Class ArqivaDABOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.ArqivaDab)
    End Sub

    Public Class DsgInfo
      Public Property Host As String = ""
      Public Property Port As Integer = 80
    End Class

    Public Property KeyId As String = ""
    Public Property Gateways As New List(Of DsgInfo)

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      If Gateways.Count = 0 Then Throw New ArgumentException("At least one gateway is required.")
      For Each g In Gateways
        ValidateHostPort(g.Host, g.Port)
      Next
    End Sub

  End Class

End Namespace
