Imports FubarDev.FtpServer
Imports FubarDev.FtpServer.FileSystem.DotNet
Imports Microsoft.Extensions.DependencyInjection

''' <summary>An anonymous FTP server on 127.0.0.1 serving a folder, for the FTP sources and destinations under test.</summary>
Public NotInheritable Class LoopbackFtpServer
  Implements IDisposable

  Private ReadOnly _Provider As ServiceProvider
  Private ReadOnly _Host As IFtpServerHost
  Public ReadOnly Property Port As Integer

  ''' <summary>
  ''' Finds a free loopback port by binding port 0, letting the system choose, and stopping that
  ''' listener again. It then configures the FubarDev server on that address and port with a .NET
  ''' file system rooted at rootPath and anonymous logins, and blocks until the host has started.
  ''' </summary>
  Public Sub New(rootPath As String)
    Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    listener.Start()
    Dim freePort = DirectCast(listener.LocalEndpoint, Net.IPEndPoint).Port
    listener.Stop()
    Port = freePort
    Dim services As New ServiceCollection()
    services.Configure(Of DotNetFileSystemOptions)(Sub(o) o.RootPath = rootPath)
    services.Configure(Of FtpServerOptions)(Sub(o)
                                              o.ServerAddress = "127.0.0.1"
                                              o.Port = freePort
                                            End Sub)
    services.AddFtpServer(Sub(b) b.UseDotNetFileSystem().EnableAnonymousAuthentication())
    _Provider = services.BuildServiceProvider()
    _Host = _Provider.GetRequiredService(Of IFtpServerHost)()
    _Host.StartAsync(Threading.CancellationToken.None).Wait()
  End Sub

  ''' <summary>
  ''' The host is stopped before the service provider that created it is disposed.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    _Host.StopAsync(Threading.CancellationToken.None).Wait()
    _Provider.Dispose()
  End Sub

End Class
