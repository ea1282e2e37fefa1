Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Sends the text as the dynamic label of a DAB service: over TCP to the multiplex server, a
    ''' "LOGIN user password" line first when credentials are required, then "DLS service text".
    ''' </summary>
    Public Class DABOutput
        Inherits OcpOutputBase

        ''' <summary>
        ''' The base settings start as DABOutputSettings so the shadowed Settings cast works before
        ''' stored settings are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.Settings = New DABOutputSettings With {.BaseOutputType = OutputTypeEnum.Dab}
        End Sub

        Public Shadows Property Settings As DABOutputSettings
            Get
                Return CType(MyBase.Settings, DABOutputSettings)
            End Get
            Set(value As DABOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.Dab
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.Dab
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                ' A server host on port 5000 with service S shows as "host:5000 (S)".
                Return $"{Settings.Host}:{Settings.Port} ({Settings.ServiceName})"
            End Get
        End Property

        Protected Overrides Async Function SendAsync(text As String) As Task(Of OutputStatus)
            Dim lines = ""
            ' The login line goes in the same buffer ahead of the DLS command, so both reach the
            ' server in one write, login first.
            If Settings.RequireCredentials Then lines &= $"LOGIN {Settings.Username} {Settings.Password}" & vbCrLf
            ' The text is placed unchanged after the service name, ending in CRLF.
            lines &= $"DLS {Settings.ServiceName} {text}" & vbCrLf
            ' Both lines are sent as UTF-8 bytes.
            Dim data = System.Text.Encoding.UTF8.GetBytes(lines)
            ' A new connection is opened for each send and closed when the Using block ends; no
            ' reply is read.
            Using client = Await ConnectTcpAsync(Settings.Host, Settings.Port)
                Await client.GetStream.WriteAsync(data, 0, data.Length)
            End Using
            ' Code 0 means only that the bytes were written; nothing from the server is checked.
            Return New OutputStatus(0, $"Sent to {DestinationText}", text)
        End Function

    End Class

End Namespace
