Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Sends the text to each Arqiva DAB gateway: an HTTP POST of keyId and text (form body) to
    ''' http://host:port/. It fails when any gateway fails.
    ''' </summary>
    Public Class ArqivaDABOutput
        Inherits OcpOutputBase

        ''' <summary>
        ''' The base settings start as this output's own settings type, so the shadowed Settings
        ''' cast works before any stored settings are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.Settings = New ArqivaDABOutputSettings With {.BaseOutputType = OutputTypeEnum.ArqivaDab}
        End Sub

        ''' <summary>
        ''' Code holding an OcpOutputBase reference reaches the base Settings instead; this getter's
        ''' CType throws if those are set to another settings type.
        ''' </summary>
        Public Shadows Property Settings As ArqivaDABOutputSettings
            Get
                Return CType(MyBase.Settings, ArqivaDABOutputSettings)
            End Get
            Set(value As ArqivaDABOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.ArqivaDab
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.Dab
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                ' Two gateways give "hostA:80, hostB:8080"; no gateways give an empty string.
                Return String.Join(", ", Settings.Gateways.Select(Function(g) $"{g.Host}:{g.Port}"))
            End Get
        End Property

        Protected Overrides Async Function SendAsync(text As String) As Task(Of OutputStatus)
            ' With no gateways the loop would leave result as Nothing, so a failure status with
            ' code -1 is returned instead.
            If Settings.Gateways.Count = 0 Then Return New OutputStatus(-1, "No gateway is set.", "")
            Dim result As OutputStatus = Nothing
            For Each gateway In Settings.Gateways
                Dim status As OutputStatus
                Try
                    ' The username is passed only when credentials are required; the password is
                    ' passed either way.
                    status = Await SendHttpAsync("POST", $"http://{gateway.Host}:{gateway.Port}/", FormEncode("keyId", Settings.KeyId, "text", text),
                                                 "application/x-www-form-urlencoded", If(Settings.RequireCredentials, Settings.Username, Nothing), Settings.Password)
                Catch ex As Exception
                    ' An exception becomes a -1 status so the remaining gateways are still sent
                    ' to.
                    status = New OutputStatus(-1, $"{gateway.Host}:{gateway.Port}: {ex.Message}", ex.ToString)
                End Try
                ' The first status is kept unless a later one fails (code below 0, or 300 and
                ' above), and the last failure wins: codes 200, 500, 404 return 404; codes 200,
                ' 200 return the first 200.
                If result Is Nothing OrElse status.Code < 0 OrElse status.Code >= 300 Then result = status
            Next
            Return result
        End Function

    End Class

End Namespace
