Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Serialization
Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs
Imports GaldeLio.MyriadOCP6.Formats
Imports GaldeLio.MyriadOCP6.OCP

Namespace Outputs

    ''' <summary>The station setting groups that switch periodic updates of outputs on and off.</summary>
    Public Enum OcpOutputClassEnum
        File
        Dab
        Encoder
        Http
        Serial
    End Enum

    ''' <summary>
    ''' An output of a station: it formats the station's now-playing text with its settings and sends
    ''' it to its destination. UpdateStatus records what was sent or why it failed.
    ''' </summary>
    Public MustInherit Class OcpOutputBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Private ReadOnly _SendLock As New SemaphoreSlim(1, 1)
        Private _LastSentKey As String
        Private _AlternateIndex As Integer

        Public MustOverride ReadOnly Property OutputType As OutputTypeEnum

        Public Overridable ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.Http
            End Get
        End Property

        Public Property Station As OCPStation

        Private _Settings As OcpOutputSettingsBase
        Public Property Settings As OcpOutputSettingsBase
            Get
                Return _Settings
            End Get
            Set(value As OcpOutputSettingsBase)
                _Settings = value
                NotifyPropertyChanged(NameOf(Settings))
                NotifyPropertyChanged(NameOf(DestinationText))
            End Set
        End Property

        Public Property Reference As Integer

        Public Overridable ReadOnly Property DestinationText As String
            Get
                Return Settings?.Name
            End Get
        End Property

        Private _Status As UpdateStatusEnum
        Public Property Status As UpdateStatusEnum
            Get
                Return _Status
            End Get
            Protected Set(value As UpdateStatusEnum)
                _Status = value
                NotifyPropertyChanged(NameOf(Status))
            End Set
        End Property

        Private _UpdateStatus As OutputStatus
        Public Property UpdateStatus As OutputStatus
            Get
                Return _UpdateStatus
            End Get
            Protected Set(value As OutputStatus)
                _UpdateStatus = value
                NotifyPropertyChanged(NameOf(UpdateStatus))
            End Set
        End Property

#Region "XML"

        ''' <summary>An empty output of the type, or Nothing for a type OCP has no output for.</summary>
        Public Shared Function Create(outputType As OutputTypeEnum) As OcpOutputBase
            Select Case outputType
                Case OutputTypeEnum.Http : Return New HttpOutput
                Case OutputTypeEnum.IpSerial : Return New IpSerialOutput
                Case OutputTypeEnum.Dab : Return New DABOutput
                Case OutputTypeEnum.ArqivaDab : Return New ArqivaDABOutput
                Case OutputTypeEnum.DABify : Return New DABifyOutput
                Case OutputTypeEnum.FileFtp : Return New FileFtpOutput
                Case OutputTypeEnum.GaldeLio : Return New GaldeLioOutput
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>An output for stored settings, by their type; Nothing for settings of no known output.</summary>
        Public Shared Function CreateFromSettings(settings As OcpOutputSettingsBase) As OcpOutputBase
            Dim result As OcpOutputBase = Nothing
            Select Case True
                Case TypeOf settings Is HttpOutputSettings : result = New HttpOutput
                Case TypeOf settings Is IpSerialOutputSettings : result = New IpSerialOutput
                Case TypeOf settings Is DABOutputSettings : result = New DABOutput
                Case TypeOf settings Is ArqivaDABOutputSettings : result = New ArqivaDABOutput
                Case TypeOf settings Is DABifyOutputSettings : result = New DABifyOutput
                Case TypeOf settings Is FileFtpOutputSettings : result = New FileFtpOutput
                Case TypeOf settings Is GaldeLioOutputSettings : result = New GaldeLioOutput
            End Select
            If result IsNot Nothing Then result.Settings = settings
            Return result
        End Function

        ''' <summary>
        ''' &lt;outputSettings&gt; with the type, base type and type reference (read by the add output
        ''' window's import) and the settings as XML in &lt;settings&gt;.
        ''' </summary>
        Public Function ToXElement() As XElement
            Dim doc As New XDocument
            Using writer = doc.CreateWriter
                Call New XmlSerializer(Settings.GetType).Serialize(writer, Settings)
            End Using
            Return New XElement("outputSettings",
                                New XElement("type", OutputType.ToString),
                                New XElement("baseOutputType", Settings.BaseOutputType.ToString),
                                New XElement("outputTypeReference", Settings.OutputTypeReference),
                                New XElement("settings", doc.Root))
        End Function

        Public Shared Function CreateFromXElement(element As XElement) As OcpOutputBase
            Dim outputType As OutputTypeEnum
            If element Is Nothing OrElse Not [Enum].TryParse(element.Element("type")?.Value, True, outputType) Then Return Nothing
            Return Create(outputType)
        End Function

        ''' <summary>Reads the settings written by ToXElement; the reference is not taken over.</summary>
        Public Sub LoadFromXElement(element As XElement)
            Dim settingsElement = element.Element("settings")?.Elements.FirstOrDefault
            If settingsElement Is Nothing Then Return
            Using reader = settingsElement.CreateReader
                Dim loaded = CType(New XmlSerializer(Settings.GetType).Deserialize(reader), OcpOutputSettingsBase)
                loaded.DBReference = 0
                Settings = loaded
            End Using
        End Sub

#End Region

#Region "Sending"

        ''' <summary>Applies changed settings: open connections are closed and the current item is sent again.</summary>
        Public Sub StartupOutput()
            _LastSentKey = Nothing
            _AlternateIndex = 0
            CloseConnection()
            If Station?.CurrentItem IsNot Nothing Then
                Dim sending = SendUpdateAsync(False)
            End If
        End Sub

        ''' <summary>Closes a connection the output keeps open (the station calls it when the output is removed or the station stops).</summary>
        Protected Friend Overridable Sub CloseConnection()
        End Sub

        Protected Overridable ReadOnly Property FormatString As String
            Get
                Return Settings.SimpleTextFormat
            End Get
        End Property

        Protected Function ProcessFormat(format As String, encoding As OcpStringEncodingEnum) As String
            Return OcpTagDecoder.OcpProcessString(format, Station, "", Nothing, encoding)
        End Function

        ''' <summary>
        ''' The text to send: the format string processed, or an alternate string in its place. An
        ''' empty text is replaced by the next alternate string. Unless alternates are only for empty
        ''' text, a periodic update sends the text and then each alternate string in turn. The append
        ''' text is added, escapes the output sends as characters are decoded and the whole is cut to
        ''' the maximum number of characters.
        ''' </summary>
        Public Function BuildText(periodic As Boolean) As String
            Dim text = ProcessFormat(FormatString, OcpStringEncodingEnum.None)
            Dim alternates = If(Settings.AlternateStrings, New List(Of String)).Where(Function(s) Not String.IsNullOrWhiteSpace(s)).ToList
            If alternates.Count > 0 Then
                If text = "" Then
                    text = ProcessFormat(alternates(_AlternateIndex Mod alternates.Count), OcpStringEncodingEnum.None)
                    _AlternateIndex += 1
                ElseIf periodic AndAlso Not Settings.OnlySendAlternateStringWhenEmpty Then
                    _AlternateIndex = (_AlternateIndex + 1) Mod (alternates.Count + 1)
                    If _AlternateIndex > 0 Then text = ProcessFormat(alternates(_AlternateIndex - 1), OcpStringEncodingEnum.None)
                End If
            End If
            If text <> "" AndAlso Not String.IsNullOrEmpty(Settings.AppendText) Then text &= Settings.AppendText
            text = DecodeEscapes(text)
            If Settings.UseMaxChars AndAlso Settings.MaxChars > 0 AndAlso text.Length > Settings.MaxChars Then text = text.Substring(0, Settings.MaxChars)
            Return text
        End Function

        ''' <summary>The text with the escapes the destination sends as characters turned into them (none here).</summary>
        Protected Overridable Function DecodeEscapes(text As String) As String
            Return text
        End Function

        Protected Overridable Function HasContent(text As String) As Boolean
            Return text <> ""
        End Function

        ''' <summary>
        ''' Sends the station's now-playing text. An empty text is sent only when UpdateWhenEmpty is
        ''' on; with UpdateOnlyOnChange a text equal to the last one sent is not sent again.
        ''' </summary>
        Public Async Function SendUpdateAsync(periodic As Boolean) As Task
            Await _SendLock.WaitAsync()
            Try
                Dim text = BuildText(periodic)
                If Not HasContent(text) AndAlso Not Settings.UpdateWhenEmpty Then Return
                If Settings.UpdateOnlyOnChange AndAlso text = _LastSentKey Then Return
                Status = UpdateStatusEnum.Updating
                Dim result As OutputStatus
                Try
                    result = Await SendAsync(text)
                Catch ex As Exception
                    result = New OutputStatus(-1, ex.Message, ex.ToString)
                End Try
                Dim ok = result.Code >= 0 AndAlso result.Code < 300
                If ok Then _LastSentKey = text
                UpdateStatus = result
                Status = If(ok, UpdateStatusEnum.Success, UpdateStatusEnum.Failed)
                Station?.Logging?.Write($"{OutputType} {DestinationText}: {If(ok, "sent", "failed")} {result.Code} {result.Description} [{text}]")
            Finally
                _SendLock.Release()
            End Try
        End Function

        ''' <summary>Sends a text as it is (outside the update rules), one send at a time with the updates.</summary>
        Protected Async Function SendTextAsync(text As String) As Task
            Await _SendLock.WaitAsync()
            Try
                UpdateStatus = Await SendAsync(text)
            Catch ex As Exception
                UpdateStatus = New OutputStatus(-1, ex.Message, ex.ToString)
                Status = UpdateStatusEnum.Failed
            Finally
                _SendLock.Release()
            End Try
        End Function

        ''' <summary>Sends the text; returns the status (code 0 or 2xx when it was sent) or throws.</summary>
        Protected MustOverride Function SendAsync(text As String) As Task(Of OutputStatus)

        Protected Shared Async Function SendHttpAsync(method As String, url As String, body As String, contentType As String,
                                                      username As String, password As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of OutputStatus)
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = method
            request.Timeout = 10000
            If Not String.IsNullOrEmpty(username) Then
                request.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(username & ":" & password))
            End If
            If headers IsNot Nothing Then
                For Each h In headers
                    request.Headers(h.Key) = h.Value
                Next
            End If
            If body IsNot Nothing Then
                Dim data = System.Text.Encoding.UTF8.GetBytes(body)
                request.ContentType = contentType
                request.ContentLength = data.Length
                Using stream = Await request.GetRequestStreamAsync()
                    Await stream.WriteAsync(data, 0, data.Length)
                End Using
            End If
            Dim response As HttpWebResponse
            Try
                response = CType(Await request.GetResponseAsync(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                response = CType(ex.Response, HttpWebResponse)
            End Try
            Using response
                Using reader As New StreamReader(response.GetResponseStream())
                    Return New OutputStatus(CInt(response.StatusCode), $"{method} {url}: {CInt(response.StatusCode)} {response.StatusDescription}", Await reader.ReadToEndAsync())
                End Using
            End Using
        End Function

        Protected Shared Function FormEncode(ParamArray pairs As String()) As String
            Dim parts As New List(Of String)
            For i = 0 To pairs.Length - 2 Step 2
                parts.Add(Uri.EscapeDataString(pairs(i)) & "=" & Uri.EscapeDataString(If(pairs(i + 1), "")))
            Next
            Return String.Join("&", parts)
        End Function

        Protected Shared Async Function ConnectTcpAsync(host As String, port As Integer) As Task(Of TcpClient)
            Dim client As New TcpClient
            Dim connecting = client.ConnectAsync(host, port)
            If Await Task.WhenAny(connecting, Task.Delay(10000)) IsNot connecting Then
                client.Close()
                Throw New TimeoutException($"Connecting to {host}:{port} timed out.")
            End If
            Await connecting
            Return client
        End Function

#End Region

    End Class

End Namespace
