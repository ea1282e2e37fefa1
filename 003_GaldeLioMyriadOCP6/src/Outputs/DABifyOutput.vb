Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Sends the text to a DABify service: an HTTP POST of stationId and text (form body) to its
    ''' network address (http:// is added when no scheme is given).
    ''' </summary>
    Public Class DABifyOutput
        Inherits OcpOutputBase

        ''' <summary>
        ''' The base settings start as DABifyOutputSettings so the shadowed Settings cast works
        ''' before stored settings are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.Settings = New DABifyOutputSettings With {.BaseOutputType = OutputTypeEnum.DABify}
        End Sub

        Public Shadows Property Settings As DABifyOutputSettings
            Get
                Return CType(MyBase.Settings, DABifyOutputSettings)
            End Get
            Set(value As DABifyOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.DABify
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.Dab
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                Return If(Settings.NetworkAddress.Contains("://"), Settings.NetworkAddress, "http://" & Settings.NetworkAddress)
            End Get
        End Property

        ''' <summary>
        ''' Not Async and with no catch: the task from SendHttpAsync is returned directly, so its
        ''' failures reach the caller, unlike the Arqiva output, which turns them into a status.
        ''' </summary>
        Protected Overrides Function SendAsync(text As String) As Task(Of OutputStatus)
            ' DestinationText is the request URL, so what is shown is what is posted to.
            Return SendHttpAsync("POST", DestinationText, FormEncode("stationId", Settings.StationId, "text", text),
                                 "application/x-www-form-urlencoded", If(Settings.RequireCredentials, Settings.Username, Nothing), Settings.Password)
        End Function

    End Class

End Namespace
