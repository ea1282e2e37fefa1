' Stand-in for the database library's UI helpers: the media browser lists the database's media files;
' the remote connection is asked for (address:port).
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections

Partial Public Class DbCoreUIShared

  Public Shared Property DebugConfig As Object

  Public Shared Sub SetDebugMode(config As Object)
    DebugConfig = config
  End Sub

  Public Shared Sub ShowSharedMediaBrowser(db As MyriadDatabase, mode As MediaBrowserStartingMode, startItem As Object, owner As Window, menus As MenuTotalsToTurnOff, contentTypes As MediaContentTypesEnum)
    Dim folder = db?.Media?.MediaFolder
    Dim files = If(folder > "" AndAlso Directory.Exists(folder), Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).ToList(), New List(Of String))
    Dim win As New Window With {.Title = $"Media Wall - {db?.DatabaseName}", .Width = 480, .Height = 400, .Owner = owner,
      .WindowStartupLocation = WindowStartupLocation.CenterOwner, .Content = New ListBox With {.ItemsSource = files}}
    win.Show()
  End Sub

  Public Shared Function SelectRemoteDatabaseReplicationConnection(owner As Window, db As MyriadDatabase, mode As SelectRemoteDatabaseWindow.SelectRemoteDatabaseParams.RemoteDatabaseDisplayModeEnum) As Task(Of ReplicationConnection)
    Dim address = PromptWindow.Ask(owner, "Remote station", "Remote Edit Server address (computer:port):", {}, "", True)
    Return Task.FromResult(If(address > "", New ReplicationConnection With {.ComputerAddress = address}, Nothing))
  End Function

End Class
