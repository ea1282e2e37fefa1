' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared dialogs: the database settings dialog (the
' settings the stand-in database holds), a media ID prompt for browsing media and the remote connection
' prompt (address:port).
Imports System.Windows.Controls
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections
Imports GaldeLio.MyriadCore6

Partial Public Class DbCoreUIShared

  Public Shared Property DebugMode As DebugMode

  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub

  ''' <summary>Edits the database's settings; True when they were changed and saved.</summary>
  Public Shared Function DisplayDatabaseSettingsAsync(db As MyriadDatabase, directoryDb As Directory6.DirectoryDatabase, user As MyriadUser, allowEditing As Boolean, silentMode As Boolean) As Task(Of Boolean)
    If db Is Nothing OrElse Not db.IsOpen Then
      MessageBox.Show(Global.GaldeLio.MyriadDatabaseCore6.My.Resources.DatabaseResources.ThereIsNoMyriadDatabaseOpenWarningText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
      Return Task.FromResult(False)
    End If
    Dim perStation As New CheckBox With {.Content = "Enable per-station attributes", .IsChecked = db.DatabaseSettings.Media.EnablePerStationAttributes, .IsEnabled = allowEditing}
    If Not DialogBuilder.ShowInputDialog(Application.Current?.MainWindow, $"Database settings - {db.DatabaseName}", "Media", perStation) OrElse Not allowEditing Then Return Task.FromResult(False)
    db.DatabaseSettings.Media.EnablePerStationAttributes = perStation.IsChecked = True
    Return Task.FromResult(db.SaveDatabaseSettings())
  End Function

  ''' <summary>Asks for a media ID (1 to the database's maximum); 0 when cancelled or not a valid ID.</summary>
  Public Shared Function BrowseForMediaId(db As MyriadDatabase, mode As Integer, user As MyriadUser, owner As Window, currentId As Integer, contentType As MediaContentTypesEnum) As Integer
    Dim box As New TextBox With {.Text = currentId.ToString()}
    If Not DialogBuilder.ShowInputDialog(owner, "Media ID", $"Media ID (1 to {db.MaxMediaId})", box) Then Return 0
    Dim id As Integer
    If Integer.TryParse(box.Text, id) AndAlso id >= 1 AndAlso id <= db.MaxMediaId Then Return id
    Return 0
  End Function

  Public Shared Sub ShowSharedMediaBrowser(db As MyriadDatabase, mode As MediaBrowserStartingMode, startItem As Object, owner As Window, menus As MenuTotalsToTurnOff, contentTypes As MediaContentTypesEnum)
    ShowSharedMediaBrowser(db, 0, Nothing, owner, 0, contentTypes)
  End Sub

  Public Shared Function SelectRemoteDatabaseReplicationConnection(owner As DependencyObject, db As MyriadDatabase, mode As SelectRemoteDatabaseWindow.SelectRemoteDatabaseParams.RemoteDatabaseDisplayModeEnum) As Task(Of ReplicationConnection)
    Dim address = DialogBuilder.PickName(If(owner Is Nothing, Nothing, Window.GetWindow(owner)), "Remote Edit Server address (computer:port)", {}, "", True)
    Return Task.FromResult(If(address > "", New ReplicationConnection With {.ComputerAddress = address}, Nothing))
  End Function

End Class
