' Stand-in for the playout program's OCP connection (Myriad Playout sends each item it plays to
' OCP; the playout program can't be had). It listens on the loopback address only, at the port
' given, and hands the XML text of each connection (one media item, read until the sender closes)
' to the callback.
Imports System.Net
Imports System.Net.Sockets

Namespace Connections

  Public Class OcpPlayoutFeed
    Implements IDisposable

    Private ReadOnly _Listener As TcpListener
    Private ReadOnly _OnItemXml As Action(Of String)

    Public Sub New(port As Integer, onItemXml As Action(Of String))
      _OnItemXml = onItemXml
      _Listener = New TcpListener(IPAddress.Loopback, port)
      _Listener.Start()
      AcceptLoop()
    End Sub

    Public ReadOnly Property Port As Integer
      Get
        Return CType(_Listener.LocalEndpoint, IPEndPoint).Port
      End Get
    End Property

    Private Async Sub AcceptLoop()
      Do
        Dim client As TcpClient
        Try
          client = Await _Listener.AcceptTcpClientAsync()
        Catch ex As Exception
          Return ' stopped
        End Try
        Try
          Dim xml As String
          Using reader As New IO.StreamReader(client.GetStream(), Text.Encoding.UTF8)
            xml = Await reader.ReadToEndAsync()
          End Using
          client.Close()
          If Not String.IsNullOrWhiteSpace(xml) Then _OnItemXml(xml)
        Catch ex As Exception
          GaldeLio.Common6.DebugCode.ReportError("Reading the playout feed", ex, True, True)
        End Try
      Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      _Listener.Stop()
    End Sub

  End Class

End Namespace
