Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6
Imports GaldeLio.MyriadOCP6.Formats
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs
Imports Xunit

''' <summary>
''' Each test builds an OCP station with outputs aimed at loopback listeners, a UDP socket or
''' temporary files, sets an item, and checks the exact text that arrives.
''' </summary>
Public Class OCPEngineTests

  ''' <summary>A 127.0.0.1 listener: each connection's text (an HTTP request, answered 200, or raw bytes until close).</summary>
  Private Class LoopbackServer
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which Port reads back after Start.
    ''' </summary>
    Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Each finished connection adds one string, and tests take them in arrival order through
    ''' NextText.
    ''' </summary>
    Public ReadOnly Received As New BlockingCollection(Of String)

    ''' <summary>
    ''' Serving runs on a thread-pool task, one connection at a time, until Dispose stops the
    ''' listener.
    ''' </summary>
    Public Sub New(http As Boolean)
      _Listener.Start()
      Task.Run(Sub() Serve(http))
    End Sub

    Public ReadOnly Property Port As Integer
      Get
        Return CType(_Listener.LocalEndpoint, IPEndPoint).Port
      End Get
    End Property

    Private Sub Serve(http As Boolean)
      Do
        Dim client As TcpClient
        Try
          client = _Listener.AcceptTcpClient()
        Catch ex As Exception
          ' AcceptTcpClient throws once the listener is stopped, which ends the loop and the task.
          Return
        End Try
        Using client
          Dim stream = client.GetStream
          Dim data As New List(Of Byte)
          If http Then
            ' Reads one byte at a time until the last four bytes are CR LF CR LF, the end of the
            ' HTTP header block.
            Do Until data.Count >= 4 AndAlso Encoding.ASCII.GetString(data.Skip(data.Count - 4).ToArray) = vbCrLf & vbCrLf
              data.Add(CByte(stream.ReadByte))
            Loop
            Dim head = Encoding.ASCII.GetString(data.ToArray)
            Dim lengthLine = head.Split({vbCrLf}, StringSplitOptions.None).FirstOrDefault(Function(l) l.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase))
            ' VB array bounds are upper indexes, so "length - 1" gives exactly Content-Length
            ' bytes. Without that header the bound is -1, which makes an empty array.
            Dim body(If(lengthLine Is Nothing, 0, CInt(lengthLine.Split(":"c)(1).Trim)) - 1) As Byte
            Dim read = 0
            ' Read can return fewer bytes than asked for, so it loops until the body is full.
            While read < body.Length
              read += stream.Read(body, read, body.Length - read)
            End While
            Received.Add(head & Encoding.UTF8.GetString(body))
            ' Answers 200 with a 2-byte body and "Connection: close", so the sender sees a
            ' complete response.
            Dim reply = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "OK")
            stream.Write(reply, 0, reply.Length)
          Else
            ' Raw mode reads until the sender closes, so each TCP send becomes exactly one
            ' received string.
            Using reader As New StreamReader(stream)
              Received.Add(reader.ReadToEnd)
            End Using
          End If
        End Using
      Loop
    End Sub

    ''' <summary>
    ''' Waits up to 5 seconds and fails the test with "nothing received" if nothing has come in.
    ''' </summary>
    Public Function NextText() As String
      Dim text As String = Nothing
      Assert.True(Received.TryTake(text, 5000), "nothing received")
      Return text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      _Listener.Stop()
    End Sub
  End Class

  ''' <summary>
  ''' Station 7 with the reference "Test FM", which OCP_STATION_REFERENCE renders.
  ''' </summary>
  Private Shared Function NewStation() As OCPStation
    Return New OCPStation(7, New OCPStationSettings With {.StationReference = "Test FM"}, False)
  End Function

  ''' <summary>
  ''' Puts the title and artist on the media event and also adds the artist at index 0. mediaId
  ''' defaults to 1, so tests pass other ids to tell items apart.
  ''' </summary>
  Private Shared Function Song(title As String, artist As String, Optional mediaId As Integer = 1) As OcpLogItem
    Dim item As New OcpLogItem With {.MediaId = mediaId, .ItemType = MediaItemTypes.Song,
      .MediaItem = New OcpMediaItem With {.[Event] = New OcpMediaItem.OcpMediaEvent With {.Title = title, .Artist = artist}}}
    item.AddArtist(0, artist)
    Return item
  End Function

  Private Shared Function HttpTo(port As Integer, method As HttpOutputSettings.HttpRequestTypeEnum, url As String, format As String) As HttpOutput
    Dim output As New HttpOutput
    output.Settings = New HttpOutputSettings With {.Host = "127.0.0.1", .Port = port, .Method = method, .Url = url, .SimpleTextFormat = format}
    Return output
  End Function

  Private Shared Function TcpTo(port As Integer, format As String) As IpSerialOutput
    Dim output As New IpSerialOutput
    output.Settings = New IpSerialOutputSettings With {.Mode = IpSerialOutputSettings.IpSerialTypeEnum.Tcp, .NetworkAddress = "127.0.0.1", .NetworkPort = port, .SimpleTextFormat = format}
    Return output
  End Function

  <Fact>
  Public Async Function SetCurrentItem_SendsFormattedTextThroughHttpGetAndPost() As Task
    Using getServer As New LoopbackServer(True), postServer As New LoopbackServer(True)
      Dim station = NewStation()
      ' Tags in a GET URL are URL-encoded, so "Rock & Roll" must arrive as "Rock%20%26%20Roll".
      station.AddOutput(HttpTo(getServer.Port, HttpOutputSettings.HttpRequestTypeEnum.Get, "/np?t=<OCP_NOW_ITEMTITLE>&a=<OCP_NOW_ARTISTNAMES>", ""))
      Dim post = HttpTo(postServer.Port, HttpOutputSettings.HttpRequestTypeEnum.Post, "/update", "<OCP_NOW_ARTISTNAMES> - <OCP_NOW_ITEMTITLE>")
      ' With credentials required, the POST must carry a Basic header of base64 "user:pass".
      post.Settings.RequireCredentials = True
      post.Settings.Username = "user"
      post.Settings.Password = "pass"
      station.AddOutput(post)

      Await station.SetCurrentItem(Song("Rock & Roll", "Band"), True)

      Assert.StartsWith("GET /np?t=Rock%20%26%20Roll&a=Band HTTP/1.1", getServer.NextText)
      Dim request = postServer.NextText
      Assert.StartsWith("POST /update HTTP/1.1", request)
      Assert.Contains("Authorization: Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes("user:pass")), request)
      ' The POST body follows the blank line after the headers and is sent without URL encoding.
      Assert.EndsWith(vbCrLf & vbCrLf & "Band - Rock & Roll", request)
      Assert.Equal(UpdateStatusEnum.Success, post.Status)
      Assert.Equal(200, post.UpdateStatus.Code)
    End Using
  End Function

  <Fact>
  Public Async Function TcpAndUdpOutputsSendTheTextWithLineEnds() As Task
    Using tcpServer As New LoopbackServer(False), udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
      Dim station = NewStation()
      ' "%0D%0A" in a format becomes CR LF in the sent text.
      station.AddOutput(TcpTo(tcpServer.Port, "NOW:<OCP_NOW_ITEMTITLE>%0D%0A"))
      Dim udpOutput As New IpSerialOutput
      udpOutput.Settings = New IpSerialOutputSettings With {.Mode = IpSerialOutputSettings.IpSerialTypeEnum.Udp, .NetworkAddress = "127.0.0.1",
        .NetworkPort = CType(udp.Client.LocalEndPoint, IPEndPoint).Port, .SimpleTextFormat = "<OCP_NOW_ARTISTNAMES>"}
      station.AddOutput(udpOutput)
      ' The receive is started before the item is set, and it is waited on for at most 5 seconds
      ' below.
      Dim receiving = udp.ReceiveAsync

      Await station.SetCurrentItem(Song("Title", "Artist"), True)

      Assert.Equal("NOW:Title" & vbCrLf, tcpServer.NextText)
      Assert.True(receiving.Wait(5000))
      Assert.Equal("Artist", Encoding.Default.GetString(receiving.Result.Buffer))
    End Using
  End Function

  <Fact>
  Public Async Function FileOutput_WritesTheTemplateWithTagsReplaced() As Task
    Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Directory.CreateDirectory(folder)
    Try
      Dim template = Path.Combine(folder, "template.xml")
      ' Tags in a template file are replaced with XML escaping, so "A < B" must be written as "A
      ' &lt; B".
      File.WriteAllText(template, "<np><title><OCP_NOW_ITEMTITLE></title><station><OCP_STATION_REFERENCE></station></np>")
      Dim output As New FileFtpOutput
      ' The "out" subfolder doesn't exist yet and is expected to be created. The second file has
      ' no source and takes its text from SimpleTextFormat instead.
      output.Settings.Files.Add(New FileFtpFileSettings With {.SourceFile = template, .DestinationFile = Path.Combine(folder, "out", "np.xml")})
      output.Settings.Files.Add(New FileFtpFileSettings With {.DestinationFile = Path.Combine(folder, "np.txt"), .SimpleTextFormat = "<OCP_NOW_ARTISTNAMES>"})
      Dim station = NewStation()
      station.AddOutput(output)

      Await station.SetCurrentItem(Song("A < B", "Artist"), True)

      Assert.Equal("<np><title>A &lt; B</title><station>Test FM</station></np>", File.ReadAllText(Path.Combine(folder, "out", "np.xml")))
      Assert.Equal("Artist", File.ReadAllText(Path.Combine(folder, "np.txt")))
    Finally
      Directory.Delete(folder, True)
    End Try
  End Function

  <Fact>
  Public Async Function RefusedOutput_RecordsFailure_AndTheOthersStillSend() As Task
    ' The probe listener on this port is already stopped, so the connection is refused.
    Dim closedPort = FreePort()
    Using server As New LoopbackServer(False)
      Dim station = NewStation()
      Dim refused = TcpTo(closedPort, "<OCP_NOW_ITEMTITLE>")
      station.AddOutput(refused)
      station.AddOutput(TcpTo(server.Port, "<OCP_NOW_ITEMTITLE>"))

      Await station.SetCurrentItem(Song("Song", "Artist"), True)

      Assert.Equal("Song", server.NextText)
      Assert.Equal(UpdateStatusEnum.Failed, refused.Status)
      ' A refused connection records the Failed status with code -1, while the second output still
      ' sends "Song".
      Assert.Equal(-1, refused.UpdateStatus.Code)
    End Using
  End Function

  <Fact>
  Public Async Function UpdateOnlyOnChange_SendsARepeatedItemOnce() As Task
    Using server As New LoopbackServer(False)
      Dim station = NewStation()
      Dim output = TcpTo(server.Port, "<OCP_NOW_ITEMTITLE>")
      ' The repeat has the same title and media id 1, so it sends nothing. "Other" has id 2 and is
      ' sent, leaving the queue empty.
      output.Settings.UpdateOnlyOnChange = True
      station.AddOutput(output)

      Await station.SetCurrentItem(Song("Same", "Artist"), True)
      Await station.SetCurrentItem(Song("Same", "Artist"), True)
      Await station.SetCurrentItem(Song("Other", "Artist", 2), True)

      Assert.Equal("Same", server.NextText)
      Assert.Equal("Other", server.NextText)
      Assert.Equal(0, server.Received.Count)
    End Using
  End Function

  <Fact>
  Public Async Function StationRules_StartTimeShowChanges_TravelFlag_AndPeriodicUpdates() As Task
    Using server As New LoopbackServer(False)
      Dim station = NewStation()
      With station.Settings
        .UpdateOnPresenterChange = True
        .TurnOnTravelFlag = True
        .TravelFlagPrefix = "TRAVEL"
        .UpdateSerialOutputs = True
        .UpdateSerialOutputsPeriod = 1
      End With
      Dim output = TcpTo(server.Port, "<OCP_NOW_ITEMTITLE>|<OCP_SHOW_PRESENTER>")
      output.Settings.TravelActivateFormat = "ON"
      output.Settings.TravelDeactivateFormat = "OFF"
      station.AddOutput(output)
      Dim first = Song("Song", "A")
      first.SetBaseEstimatedStartDateTimeUtc(New Date(2026, 1, 1, 10, 0, 0, DateTimeKind.Utc))
      Await station.SetCurrentItem(first, True)
      ' The first item has no show yet, so the presenter tag renders empty.
      Assert.Equal("Song|", server.NextText)

      ' A copy whose start time moves one minute, then a show without a presenter, then the same
      ' show with "Jo". The next text must be "Song|Jo", so neither earlier step may have sent
      ' anything.
      Dim moved As New OcpLogItem(first)
      moved.SetBaseEstimatedStartDateTimeUtc(first.GetBaseEstimatedStartDateTimeUtc.AddMinutes(1))
      Await station.SetCurrentItem(moved, True)
      Await station.SetShowInfoAsync(New NowPlaying.ShowInformation With {.Title = "Breakfast"})
      Await station.SetShowInfoAsync(New NowPlaying.ShowInformation With {.Title = "Breakfast", .Presenter = "Jo"})
      Assert.Equal("Song|Jo", server.NextText)

      ' A title starting with the "TRAVEL" prefix turns the flag on. "ON" and the item text may
      ' arrive in either order, hence Contains on both.
      Await station.SetCurrentItem(Song("TRAVEL news", "", 9), True)
      Assert.True(station.TravelFlagIsActive)
      Dim sent = {server.NextText, server.NextText}
      Assert.Contains("ON", sent)
      Assert.Contains("TRAVEL news|Jo", sent)
      station.TravelClearFlag()
      Assert.Equal("OFF", server.NextText)

      ' With periodic updates on, starting the station resends the current text without any new
      ' item.
      station.Start(0)
      Try
        Assert.Equal("TRAVEL news|Jo", server.NextText)
      Finally
        station.Stop()
      End Try
    End Using
  End Function

  <Fact>
  Public Sub BuildText_AlternateWhenEmpty_AppendText_AndMaxChars()
    Dim station = NewStation()
    ' Nothing listens on port 1; the test only calls BuildText.
    Dim output = TcpTo(1, "<OCP_NOW_NOTES>")
    output.Settings.AlternateStrings = New List(Of String) From {"Alt <OCP_STATION_REFERENCE>", "Second"}
    output.Settings.AppendText = "!"
    output.Settings.UseMaxChars = True
    output.Settings.MaxChars = 8
    station.AddOutput(output)
    ' Notes are empty, so the alternates are used in turn. "Alt Test FM" plus "!" is cut to 8
    ' characters: "Alt Test". "Second" plus "!" is 7 characters and fits. Later, "Notes here!" is
    ' cut to "Notes he".
    station.SetCurrentItem(Song("T", "A"), False).Wait()

    Assert.Equal("Alt Test", output.BuildText(False))
    Assert.Equal("Second!", output.BuildText(False))

    station.CurrentItem.Notes = "Notes here"
    Assert.Equal("Notes he", output.BuildText(True))
  End Sub

  <Fact>
  Public Sub TagDecoder_ReplacesTags_KeepsUnknownOnes_AndEvaluatesConditions()
    Dim station = NewStation()
    station.Settings.RemoveArtistTitleChevrons = True
    station.SetCurrentItem(Song("<Title>", "Artist"), False).Wait()
    station.SetNextItem(0, Song("Next", "Other"), False).Wait()
    ' A "[(condition)text]" part is kept only when its condition holds. "=song" matches the Song
    ' type, so the "!=Song" part drops out. With chevron removal on, "<Title>" renders as "Title".
    ' The unknown tag and "<b>" stay as written.
    Dim format = "[(<OCP_NOW_ITEMTYPE>=song)<OCP_NOW_ITEMTITLE> by <OCP_NOW_ARTISTNAMES>][(<OCP_NOW_ITEMTYPE>!=Song)X] then <OCP_NEXT_ITEMTITLE> <OCP_NOW_UNKNOWN> <b>"

    Assert.Equal("Title by Artist then Next <OCP_NOW_UNKNOWN> <b>", OcpTagDecoder.OcpProcessString(format, station, "", Nothing, OcpStringEncodingEnum.None))
    ' The item passed in is used instead of the current one, and Url encoding turns "a/b" into
    ' "a%2Fb".
    Assert.Equal("a%2Fb", OcpTagDecoder.OcpProcessString("<OCP_NOW_ITEMTITLE>", station, "", Song("a/b", ""), OcpStringEncodingEnum.Url))
  End Sub

  <Fact>
  Public Sub History_KeepsItemsInOrder_AndSkipsAnImmediateRepeat()
    Dim station = NewStation()
    ' Media ids are the title lengths: 3, 3, 3 and 5. "Two" follows "One" with the same id and is
    ' still kept, while the immediate second "Two" is skipped.
    For Each title In {"One", "Two", "Two", "Three"}
      station.SetCurrentItem(Song(title, "A", title.Length), False).Wait()
    Next

    Assert.Equal({"One", "Two", "Three"}, station.Items.Select(Function(i) i.Title).ToArray)
  End Sub

  <Fact>
  Public Sub OutputXml_RoundTripsThroughToXElementAndCreateFromXElement()
    Dim output = TcpTo(4001, "<OCP_NOW_ITEMTITLE>")
    output.Settings.Name = "Studio sign"
    output.Settings.AlternateStrings = New List(Of String) From {"Alt"}
    output.Settings.DBReference = 12

    ' The element is wrapped in a "galdeLio.Ocp5" root and reparsed from text, so the round trip
    ' goes through serialized XML.
    Dim element = XElement.Parse(New XElement("galdeLio.Ocp5", output.ToXElement).ToString).Element("outputSettings")
    Dim copy = OcpOutputBase.CreateFromXElement(element)
    copy.LoadFromXElement(element)

    Dim settings = Assert.IsType(Of IpSerialOutput)(copy).Settings
    Assert.Equal("Studio sign", settings.Name)
    Assert.Equal(4001, settings.NetworkPort)
    Assert.Equal({"Alt"}, settings.AlternateStrings)
    ' DBReference 12 is not carried over and must come back as 0.
    Assert.Equal(0, settings.DBReference)
  End Sub

  <Fact>
  Public Async Function StandardMode_StationReadFromTheDatabaseRefusesAProOutput() As Task
    Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Directory.CreateDirectory(folder)
    Try
      ' The stations file lists only station 3, so reading station 4 below must return Nothing.
      File.WriteAllText(Path.Combine(folder, "stations.json"), "[{""StationId"":3,""StationName"":""Three FM""}]")
      Dim database = OpenDatabase(folder)
      Dim reference = Await database.OcpStorage.WriteOutputSettingsAsync(3, OutputTypeEnum.Http, New HttpOutputSettings With {.Host = "127.0.0.1", .Port = 80}, Nothing)

      ' In standard mode, adding a DAB or HTTP output throws InvalidOperationException and a
      ' FileFtpOutput is allowed. The stored HTTP output is still read back under its reference.
      Dim station = Await OCPFN.ReadOcpStationAsync(database, 3, False, True)

      Assert.False(station.IsProMode)
      Assert.Equal("Three FM", station.Settings.StationReference)
      Assert.Equal(reference, Assert.IsType(Of HttpOutput)(station.Outputs.Single).Reference)
      Assert.Throws(Of InvalidOperationException)(Sub() station.AssertCanAddOutput(New DABOutput))
      Assert.Throws(Of InvalidOperationException)(Sub() station.AssertCanAddOutput(New HttpOutput))
      station.AssertCanAddOutput(New FileFtpOutput)
      Assert.Null(Await OCPFN.ReadOcpStationAsync(database, 4, False, True))
    Finally
      Directory.Delete(folder, True)
    End Try
  End Function

  <Fact>
  Public Async Function StandardMode_AStoredOutputTheLicenceRefusesSendsNothing_TheAllowedOneSends() As Task
    Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Directory.CreateDirectory(folder)
    Try
      Using tcpServer As New LoopbackServer(False), dabServer As New LoopbackServer(False)
        File.WriteAllText(Path.Combine(folder, "stations.json"), "[{""StationId"":3,""StationName"":""Three FM""}]")
        Dim database = OpenDatabase(folder)
        ' The DAB output is stored even though standard mode refuses it. Once the station is read
        ' back, only the TCP output may send, and the DAB listener must get nothing within 1
        ' second.
        Await database.OcpStorage.WriteOutputSettingsAsync(3, OutputTypeEnum.Dab, New DABOutputSettings With {.Host = "127.0.0.1", .Port = dabServer.Port, .SimpleTextFormat = "<OCP_NOW_ITEMTITLE>"}, Nothing)
        Await database.OcpStorage.WriteOutputSettingsAsync(3, OutputTypeEnum.IpSerial, TcpTo(tcpServer.Port, "<OCP_NOW_ITEMTITLE>").Settings, Nothing)

        Dim station = Await OCPFN.ReadOcpStationAsync(database, 3, False, True)
        Await station.SetCurrentItem(Song("Song", "Artist"), True)

        Assert.Equal("Song", tcpServer.NextText)
        Assert.False(dabServer.Received.TryTake(Nothing, 1000))
      End Using
    Finally
      Directory.Delete(folder, True)
    End Try
  End Function

  <Fact>
  Public Async Function HttpGet_CarriesTheBuiltTextWhereTheUrlEndsWithEquals() As Task
    Using server As New LoopbackServer(True)
      Dim station = NewStation()
      ' The URL has no leading slash and ends with "song=". The built text, including the appended
      ' "!" as "%21", is URL-encoded after it, and the request path gains a leading "/".
      Dim output = HttpTo(server.Port, HttpOutputSettings.HttpRequestTypeEnum.Get, "admin/metadata?mount=/live&mode=updinfo&song=", "<OCP_NOW_ARTISTNAMES> - <OCP_NOW_ITEMTITLE>")
      output.Settings.AppendText = "!"
      station.AddOutput(output)

      Await station.SetCurrentItem(Song("Rock & Roll", "Band"), True)

      Assert.StartsWith("GET /admin/metadata?mount=/live&mode=updinfo&song=Band%20-%20Rock%20%26%20Roll%21 HTTP/1.1", server.NextText)
    End Using
  End Function

  <Fact>
  Public Async Function GaldeLioOutput_SetUpWithItsWindowsFieldsOnly_PostsTheItem() As Task
    Using server As New LoopbackServer(True)
      Dim station = NewStation()
      ' Only the protocol, host, port, URL and API key are set. The post must carry "X-API-Key"
      ' and a JSON body with an empty station and the text "Artist - Title".
      Dim output As New GaldeLioOutput
      With output.Settings
        .Protocol = HttpProtocolEnum.Http
        .Host = "127.0.0.1"
        .Port = server.Port
        .Url = "nowplaying"
        .APIKey = "key"
      End With
      station.AddOutput(output)

      Await station.SetCurrentItem(Song("Title", "Artist"), True)

      Dim request = server.NextText
      Assert.StartsWith("POST /nowplaying HTTP/1.1", request)
      Assert.Contains("X-API-Key: key", request)
      Assert.EndsWith("{""station"":"""",""text"":""Artist - Title""}", request)
    End Using
  End Function

  <Fact>
  Public Async Function MaxChars_CutsAfterTheLineEndEscapesAreCharacters() As Task
    Using server As New LoopbackServer(False)
      Dim station = NewStation()
      ' "C:First" plus CR LF is 9 characters, within the 12 allowed. If the escapes counted as
      ' their six written characters, the text would be 13 and would be cut.
      Dim output = TcpTo(server.Port, "C:<OCP_NOW_ITEMTITLE>%0D%0A")
      output.Settings.UseMaxChars = True
      output.Settings.MaxChars = 12
      station.AddOutput(output)

      Await station.SetCurrentItem(Song("First", "Artist"), True)

      Assert.Equal("C:First" & vbCrLf, server.NextText)
    End Using
  End Function

  <Fact>
  Public Async Function PlayoutFeed_ItemXmlBecomesTheCurrentItemAndIsSent() As Task
    Using server As New LoopbackServer(False)
      Dim station = NewStation()
      station.AddOutput(TcpTo(server.Port, "<OCP_NOW_ARTISTNAMES> / <OCP_NOW_ITEMTITLE>"))
      ' The station listens on this feed port for item XML from playout.
      station.Start(FeedPort:=FreePort())
      Try
        Using client As New TcpClient
          Await client.ConnectAsync(IPAddress.Loopback, station.FeedPort)
          ' The expected result is a current item with media id 5, a duration of 200 seconds, and
          ' "Playout / Fed" sent to the TCP output.
          Dim xml = Encoding.UTF8.GetBytes("<mediaItem><mediaId>5</mediaId><itemType>Song</itemType><title>Fed</title><artist>Playout</artist><duration>200</duration></mediaItem>")
          client.GetStream.Write(xml, 0, xml.Length)
        End Using

        Assert.Equal("Playout / Fed", server.NextText)
        Assert.Equal(5, station.CurrentItem.MediaId)
        Assert.Equal(TimeSpan.FromSeconds(200), station.CurrentItem.Duration)
      Finally
        station.Stop()
      End Try
    End Using
  End Function

  <Fact>
  Public Async Function Engine_StartsNoUnlicensedProfileStation_AnAddedOneFeedsOnItsOcpConnectionPort() As Task
    Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Directory.CreateDirectory(folder)
    ' Created before the Try so the Finally can always stop it.
    Dim engine As New OcpEngine
    Try
      File.WriteAllText(Path.Combine(folder, "stations.json"), "[{""StationId"":2,""StationName"":""Two FM""}]")
      Dim database = OpenDatabase(folder)
      Dim port = FreePort()
      ' ConnectionNumber is the offset from FeedBasePort, so the station's feed port works out to
      ' exactly the chosen port.
      Dim connection As New MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings With {
        .IsEnabled = True, .SendNowPlayingInformation = True, .StationReference = "two fm", .ConnectionNumber = port - OcpEngine.FeedBasePort}
      Assert.True((Await DbCoreShared.WriteStationConnectionsAsync(database, 2, New List(Of MyriadDatabaseCore6.Stations.Settings.Connections.ConnectionSettingsBase) From {connection})).Result)

      ' No station may be started from the station infos; the station added after that must listen
      ' on the chosen port.
      Await engine.StartAsync(database, database.ReadStationInfos(Nothing, True, False), False, True)
      Assert.Empty(engine.OCPStations)
      Await engine.AddStationAsync(database, Await OCPFN.ReadOcpStationAsync(database, 2, False, True))

      Dim station = engine.OCPStations.Single
      Assert.Equal(2, station.StationId)
      Assert.Equal(port, station.FeedPort)
    Finally
      engine.Stop()
      Directory.Delete(folder, True)
    End Try
  End Function

  ''' <summary>
  ''' The probe is stopped before returning, so the port is free to bind again and a connection to
  ''' it is refused until something listens there.
  ''' </summary>
  Private Shared Function FreePort() As Integer
    Dim probe As New TcpListener(IPAddress.Loopback, 0)
    probe.Start()
    Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
    probe.Stop()
    Return port
  End Function

  ''' <summary>The database whose folder is the given one.</summary>
  Private Shared Function OpenDatabase(folder As String) As MyriadDatabase
    ' The database is named after the folder's last segment and opened in its parent directory.
    Dim database As New MyriadDatabase(Nothing, New SharedSettings.FileLocationsClass, Nothing)
    Assert.True(database.OpenDatabaseAsync(Path.GetFileName(folder), Path.GetDirectoryName(folder), New OpenDatabaseParams(False, True)).Result)
    Return database
  End Function

End Class
