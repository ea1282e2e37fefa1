' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' an HTTP GET/POST destination.
Imports System.ComponentModel

Namespace OCP.Outputs

  Public Class HttpOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.Http)
    End Sub

    Public Enum HttpProtocolEnum
      <Description("http://")> Http
      <Description("https://")> Https
    End Enum

    Public Enum HttpRequestTypeEnum
      [Get]
      Post
    End Enum

    Public Property Method As HttpRequestTypeEnum
    Public Property Protocol As HttpProtocolEnum
    Public Property Host As String = ""
    Public Property Port As Integer = 80
    Public Property Url As String = ""
    Public Property UseQueryStringInPostMode As Boolean

    Public ReadOnly Property FullOutputUrl As String
      Get
        Dim path = If(Url, "")
        If path <> "" AndAlso Not path.StartsWith("/") Then path = "/" & path
        Return If(Protocol = HttpProtocolEnum.Https, "https://", "http://") & Host & ":" & Port & path
      End Get
    End Property

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      ValidateHostPort(Host, Port)
    End Sub

  End Class

End Namespace
