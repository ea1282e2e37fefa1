Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Sends to a web server. GET requests the URL with its tags filled in (URL-escaped) and, where
    ''' the URL ends with "=" and a format is set, the URL-escaped text after it. POST sends
    ''' the text as the body to that URL when UseQueryStringInPostMode is on; otherwise the URL's query
    ''' string, when it has one, becomes the form body. The text is the format string, or the URL
    ''' when there is none.
    ''' </summary>
    Public Class HttpOutput
        Inherits OcpOutputBase

        Public Sub New()
            MyBase.Settings = New HttpOutputSettings With {.BaseOutputType = OutputTypeEnum.Http}
        End Sub

        Public Shadows Property Settings As HttpOutputSettings
            Get
                Return CType(MyBase.Settings, HttpOutputSettings)
            End Get
            Set(value As HttpOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.Http
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return If(Settings.BaseOutputType = OutputTypeEnum.Encoder, OcpOutputClassEnum.Encoder, OcpOutputClassEnum.Http)
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                Return Settings.FullOutputUrl
            End Get
        End Property

        Protected Overrides ReadOnly Property FormatString As String
            Get
                Return If(String.IsNullOrEmpty(Settings.SimpleTextFormat), Settings.Url, Settings.SimpleTextFormat)
            End Get
        End Property

        Protected Overrides Function SendAsync(text As String) As Task(Of OutputStatus)
            Dim url = ProcessFormat(Settings.FullOutputUrl, OcpStringEncodingEnum.Url)
            Dim user = If(Settings.RequireCredentials, Settings.Username, Nothing)
            If Settings.Method = HttpOutputSettings.HttpRequestTypeEnum.Get Then
                If Not String.IsNullOrEmpty(Settings.SimpleTextFormat) AndAlso url.EndsWith("=") Then url &= Uri.EscapeDataString(text)
                Return SendHttpAsync("GET", url, Nothing, Nothing, user, Settings.Password)
            End If
            Dim queryStart = url.IndexOf("?"c)
            If Settings.UseQueryStringInPostMode OrElse queryStart < 0 Then
                Return SendHttpAsync("POST", url, text, "text/plain; charset=utf-8", user, Settings.Password)
            End If
            Return SendHttpAsync("POST", url.Substring(0, queryStart), url.Substring(queryStart + 1), "application/x-www-form-urlencoded", user, Settings.Password)
        End Function

    End Class

End Namespace
