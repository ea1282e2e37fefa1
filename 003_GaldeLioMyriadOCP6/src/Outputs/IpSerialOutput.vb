Imports System.IO.Ports
Imports System.Net.Sockets
Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Sends the text as bytes over TCP, UDP or a serial port (%0D and %0A in the text are sent as
    ''' CR and LF). Unless CloseAfterSend is on, the TCP connection or serial port stays open for the
    ''' next update. Slow send writes one byte at a time; delay close waits a second before closing.
    ''' </summary>
    Public Class IpSerialOutput
        Inherits OcpOutputBase

        ''' <summary>
        ''' TCP connection kept between sends. It is replaced when it is Nothing or reports not
        ''' Connected, and CloseConnection closes it and clears it.
        ''' </summary>
        Private _Tcp As TcpClient
        ''' <summary>
        ''' Serial port kept between sends. It is opened again when it is Nothing or no longer open,
        ''' and CloseConnection closes it and clears it.
        ''' </summary>
        Private _Port As SerialPort

        Public Sub New()
            ' The settings go through the base setter so the base class and its change
            ' notifications see them.
            MyBase.Settings = New IpSerialOutputSettings With {.BaseOutputType = OutputTypeEnum.IpSerial}
        End Sub

        Public Shadows Property Settings As IpSerialOutputSettings
            Get
                ' CType throws InvalidCastException if the base Settings were set to another
                ' settings type; Nothing passes through as Nothing.
                Return CType(MyBase.Settings, IpSerialOutputSettings)
            End Get
            Set(value As IpSerialOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.IpSerial
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.Serial
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                ' Mode picks the text, for example "COM3 (9600,8,0,1)" for serial. Any mode other
                ' than Serial or Udp is shown as TCP, the same way SendAsync treats it.
                Select Case Settings.Mode
                    Case IpSerialOutputSettings.IpSerialTypeEnum.Serial : Return $"{Settings.ComPort} ({Settings.SerialSettings})"
                    Case IpSerialOutputSettings.IpSerialTypeEnum.Udp : Return $"UDP {Settings.NetworkAddress}:{Settings.NetworkPort}"
                    Case Else : Return $"TCP {Settings.NetworkAddress}:{Settings.NetworkPort}"
                End Select
            End Get
        End Property

        ''' <summary>Sends the travel activate or deactivate format, when one is set.</summary>
        Public Async Function SendTravelAsync(activate As Boolean) As Task
            Dim format = If(activate, Settings.TravelActivateFormat, Settings.TravelDeactivateFormat)
            If String.IsNullOrEmpty(format) Then Return
            ' SendTextAsync sends its text unchanged, so escapes are decoded here. No append text,
            ' alternates, maximum length or update rules apply, unlike BuildText.
            Await SendTextAsync(DecodeEscapes(ProcessFormat(format, OcpStringEncodingEnum.None)))
        End Function

        Protected Overrides Async Function SendAsync(text As String) As Task(Of OutputStatus)
            ' data.Length counts bytes in Encoding.Default, which can be more than the character
            ' count when the text has non-ASCII characters.
            Dim data = System.Text.Encoding.Default.GetBytes(text)
            Select Case Settings.Mode
                Case IpSerialOutputSettings.IpSerialTypeEnum.Udp
                    ' A new UdpClient is used for each send, so UDP keeps nothing open between
                    ' sends.
                    Using udp As New UdpClient
                        Await udp.SendAsync(data, data.Length, Settings.NetworkAddress, Settings.NetworkPort)
                    End Using
                Case IpSerialOutputSettings.IpSerialTypeEnum.Tcp
                    ' Connected reflects the last socket operation, so a dropped connection may
                    ' show up only after a write fails; the following send then reconnects.
                    If _Tcp Is Nothing OrElse Not _Tcp.Connected Then
                        ' The old client is closed before it is replaced so its socket is
                        ' released.
                        _Tcp?.Close()
                        _Tcp = Await ConnectTcpAsync(Settings.NetworkAddress, Settings.NetworkPort)
                    End If
                    Dim stream = _Tcp.GetStream
                    Await WriteAsync(Function(b, o, c) stream.WriteAsync(b, o, c), data)
                Case Else
                    ' Case Else covers Serial and any other mode value.
                    If _Port Is Nothing OrElse Not _Port.IsOpen Then
                        _Port = OpenSerialPort()
                    End If
                    ' The lambda captures this local rather than _Port, so the write still uses
                    ' this port if CloseConnection clears the field meanwhile.
                    Dim port = _Port
                    ' SerialPort.Write blocks, so it runs on the thread pool.
                    Await WriteAsync(Function(b, o, c) Task.Run(Sub() port.Write(b, o, c)), data)
            End Select
            If Settings.CloseAfterSend Then
                ' With DelayClose the connection stays open one second after the last write before
                ' it is closed.
                If Settings.DelayClose Then Await Task.Delay(1000)
                CloseConnection()
            End If
            ' Code 0 counts as success in SendUpdateAsync, which accepts codes 0 to 299.
            Return New OutputStatus(0, $"Sent {data.Length} bytes to {DestinationText}", text)
        End Function

        ''' <summary>%0D and %0A as CR and LF, before the text is cut to its maximum length.</summary>
        Protected Overrides Function DecodeEscapes(text As String) As String
            ' The match is case-sensitive, so "%0d" stays as text. "A%0D%0A" becomes A, CR, LF,
            ' three characters toward MaxChars.
            Return text.Replace("%0D", vbCr).Replace("%0A", vbLf)
        End Function

        Private Async Function WriteAsync(write As Func(Of Byte(), Integer, Integer, Task), data As Byte()) As Task
            ' In slow send each byte is a separate write followed by 10 ms, so 100 bytes take at
            ' least one second.
            If Settings.UseSlowSend Then
                For i = 0 To data.Length - 1
                    Await write(data, i, 1)
                    Await Task.Delay(10)
                Next
            Else
                Await write(data, 0, data.Length)
            End If
        End Function

        ''' <summary>The port with SerialSettings read as baud, data bits, parity and stop bits (.NET numbers).</summary>
        Private Function OpenSerialPort() As SerialPort
            ' Appending ",,," guarantees parts(0) to parts(3) exist even for an empty or null
            ' setting. For example, "19200,7,2" gives baud 19200, 7 data bits, parity 2 (Even) and
            ' the default StopBits.One. Val returns 0 for non-numeric text, which selects the
            ' defaults; parity 0 is None.
            Dim parts = (If(Settings.SerialSettings, "") & ",,,").Split(","c)
            Dim port As New SerialPort(Settings.ComPort) With {
                .BaudRate = If(Val(parts(0)) > 0, CInt(Val(parts(0))), 9600),
                .DataBits = If(Val(parts(1)) > 0, CInt(Val(parts(1))), 8),
                .Parity = CType(CInt(Val(parts(2))), Parity),
                .StopBits = If(Val(parts(3)) > 0, CType(CInt(Val(parts(3))), StopBits), StopBits.One),
                .Handshake = CType(Settings.Handshaking, Handshake)}
            ' Open throws when the port is missing or in use. The exception leaves SendAsync, and
            ' _Port keeps its previous value.
            port.Open()
            Return port
        End Function

        Protected Friend Overrides Sub CloseConnection()
            ' Clearing both fields makes the next send open a fresh connection.
            _Tcp?.Close()
            _Tcp = Nothing
            _Port?.Close()
            _Port = Nothing
        End Sub

    End Class

End Namespace
