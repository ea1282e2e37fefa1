Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs
Imports GaldeLio.MyriadOCP6.Outputs

''' <summary>Settings of a GaldeLio output: the GaldeLio station, its API key and the service's address.</summary>
Public Class GaldeLioOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
        MyBase.New(OutputTypeEnum.GaldeLio)
    End Sub

    Public Property BRStationName As String = ""
    Public Property Method As HttpRequestTypeEnum = HttpRequestTypeEnum.Post
    Public Property Protocol As HttpProtocolEnum = HttpProtocolEnum.Https
    Public Property Host As String = ""
    Public Property Port As Integer = 443
    Public Property APIKey As String = ""
    Public Property Url As String = ""

    ''' <summary>
    ''' Joins the protocol's description, the host, ":", the port and the path. A path without a
    ''' leading "/" gets one, so Url "now" on port 443 ends in ":443/now". An empty Url adds
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property FullOutputUrl As String
        Get
            Dim path = If(Url, "")
            If path <> "" AndAlso Not path.StartsWith("/") Then path = "/" & path
            Return Protocol.EnumDescription & Host & ":" & Port & path
        End Get
    End Property

    ''' <summary>
    ''' The base checks run first, then host and port. A blank or whitespace API key throws
    ''' ArgumentException.
    ''' </summary>
    Public Overrides Sub ValidateSettings()
        MyBase.ValidateSettings()
        ValidateHostPort(Host, Port)
        If String.IsNullOrWhiteSpace(APIKey) Then Throw New ArgumentException("An API key is required.")
    End Sub

End Class

''' <summary>
''' Sends to the GaldeLio service with the station's API key (header X-API-Key): GET requests the
''' URL with its tags filled in; POST sends {"station":..,"text":..} as JSON. Its settings window
''' sets no text format: the text is then the now-playing artist and title.
''' </summary>
Public Class GaldeLioOutput
    Inherits OcpOutputBase

    Public Sub New()
        ' BaseOutputType is set on the new settings object so that it records this output's type.
        MyBase.Settings = New GaldeLioOutputSettings With {.BaseOutputType = OutputTypeEnum.GaldeLio}
    End Sub

    ''' <summary>
    ''' This gives a typed view of the base's settings. The getter's CType throws if the base holds
    ''' settings of another type.
    ''' </summary>
    Public Shadows Property Settings As GaldeLioOutputSettings
        Get
            Return CType(MyBase.Settings, GaldeLioOutputSettings)
        End Get
        Set(value As GaldeLioOutputSettings)
            MyBase.Settings = value
        End Set
    End Property

    Public Overrides ReadOnly Property OutputType As OutputTypeEnum
        Get
            Return OutputTypeEnum.GaldeLio
        End Get
    End Property

    Public Overrides ReadOnly Property DestinationText As String
        Get
            Return Settings.FullOutputUrl
        End Get
    End Property

    Protected Overrides ReadOnly Property FormatString As String
        Get
            ' The default sends "artist - title". The conditional section emits the artist and " -
            ' " only when the artist names are not empty, so a title "T" with no artist gives "T".
            Return If(String.IsNullOrEmpty(Settings.SimpleTextFormat), "[(<OCP_NOW_ARTISTNAMES>!=)<OCP_NOW_ARTISTNAMES> - ]<OCP_NOW_ITEMTITLE>", Settings.SimpleTextFormat)
        End Get
    End Property

    Protected Overrides Function SendAsync(text As String) As Task(Of OutputStatus)
        Dim headers As New Dictionary(Of String, String) From {{"X-API-Key", Settings.APIKey}}
        ' The URL's own tags are filled in with URL escaping, so a GET request carries its data in
        ' the URL.
        Dim url = ProcessFormat(Settings.FullOutputUrl, OcpStringEncodingEnum.Url)
        If Settings.Method = HttpRequestTypeEnum.Get Then
            ' GET sends no body, so the text argument is not used on this path.
            Return SendHttpAsync("GET", url, Nothing, Nothing, Nothing, Nothing, headers)
        End If
        ' Serialising the dictionary escapes the text for JSON.
        Dim body = Newtonsoft.Json.JsonConvert.SerializeObject(New Dictionary(Of String, String) From {{"station", Settings.BRStationName}, {"text", text}})
        Return SendHttpAsync("POST", url, body, "application/json", Nothing, Nothing, headers)
    End Function

End Class
