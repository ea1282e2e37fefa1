' On first activation, the window has the user pick a database unless a single one is configured.
' It then has them pick a remote-enabled playout or media engine location, connects a playout
' client to that location and logs each step to a status list. Connection state changes are logged
' as they arrive, and on Connected the remote hub is asked for its application version. An empty
' choice at either picker, no matching locations or a failed database open closes the window, and
' closing disconnects and drops the client.
Imports System.ComponentModel
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.Common6.DatabaseDescription
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadRemote6.Server.My.Resources
Imports GaldeLio.MyriadCore6.Connections.Responses
Imports GaldeLio.MyriadCore6.CoreClasses
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadPlayoutCore6.Connections.SignalR

Public Class TestConnectionWindow
  ''' <summary>
  ''' Keeps StartTestingAsync to one run per window, because Activated fires every time the window
  ''' regains focus; it is never reset.
  ''' </summary>
  Private _Started As Boolean
  ''' <summary>
  ''' Because the handlers below are attached through Handles, setting this field to Nothing on
  ''' closing also detaches them.
  ''' </summary>
  Private WithEvents _PlayoutConnection As PlayoutManagerClient

  Private Sub TestConnectionWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    If Not Me._Started Then
      Me.StartTestingAsync()
    End If
  End Sub

  ''' <summary>
  ''' Goes through DispatchService so that connection event handlers, which may run off the UI
  ''' thread, can log safely.
  ''' </summary>
  Public Sub AddToStatus(message As String)
    DispatchService.Invoke(
    Sub()
      Me.TestStatusListBox.Items.Add(message)
      ' After the Add, Count - 1 is the new entry's index, so a third message selects index 2 and
      ' scrolls to it.
      Me.TestStatusListBox.SelectedIndex = Me.TestStatusListBox.Items.Count - 1
      Me.TestStatusListBox.ScrollIntoView(Me.TestStatusListBox.Items(Me.TestStatusListBox.SelectedIndex))
    End Sub)

  End Sub

  Private Sub _PlayoutConnection_ConnectionStateException(sender As MyriadPlayoutCore6.Connections.SignalR.PlayoutManagerClient, e As RemoteClientConnectionBase.ConnectionStateExceptionEventArgs) Handles _PlayoutConnection.ConnectionStateException

  End Sub

  Protected Overrides Sub OnSourceInitialized(e As System.EventArgs)
    MyBase.OnSourceInitialized(e)
    ' The background hook is applied only under the dark theme.
    If TelerikMethods.Current.IsDarkTheme Then
      BackgroundColourManager.HookWindowForBackground(Me)
    End If
  End Sub

  Private Async Sub _PlayoutConnection_ConnectionStateChanged(sender As MyriadPlayoutCore6.Connections.SignalR.PlayoutManagerClient, e As RemoteClientConnectionBase.StateChangeEventArgs) Handles _PlayoutConnection.ConnectionStateChanged
    Me.AddToStatus(String.Format(RemoteResources.ConnectionStateChangedValueText, e.ConnectionState.ToString))
    ' Only the Connected state triggers a follow-up request; other states are just logged.
    Select Case e.ConnectionState
      Case ConnectionStateEnum.Connected

        Try
          ' The hub method is called by name, so this string must match the method exposed by the
          ' remote side.
          Dim verResult As ObjectResult(Of ApplicationVersion) = Await Me._PlayoutConnection.HubProxy.Invoke(Of ObjectResult(Of ApplicationVersion))("GetApplicationVersion")
          If verResult Is Nothing Then
            Me.AddToStatus(RemoteResources.AppVersionCouldNotBeReadFromMyriadPlayoutText)
          Else
            Me.AddToStatus(String.Format(RemoteResources.ApplicationVersionValueText, verResult.Result.AssemblyVersion.ToString))
          End If
        Catch ex As Exception
          ' Exceptions are caught here because an Async Sub event handler has no caller to pass
          ' them to.
          ReportError(RemoteResources.RequestingTheApplicationVersionText, ex, True)
        End Try
    End Select
  End Sub

  ''' <summary>
  ''' The handler returns at its first pending Await, so the window goes on closing without waiting
  ''' for the disconnect to finish.
  ''' </summary>
  Private Async Sub TestConnectionWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    If Me._PlayoutConnection IsNot Nothing Then
      Await Me._PlayoutConnection.DisconnectAsync()
      Me._PlayoutConnection = Nothing
    End If
  End Sub

  Sub New()
    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
  End Sub

  Public Async Sub StartTestingAsync()
    ' The flag is set before the database picker, whose closing reactivates this window.
    Me._Started = True
    ' A configured single database name skips the picker entirely.
    Dim databaseName As String = My.Application.RemoteEditServerSettings.SingleDatabaseName
    If String.IsNullOrWhiteSpace(databaseName) Then
      databaseName = SelectDatabaseWindow.Show(Me, My.Application.SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, DatabaseTypeEnum.MyriadRemote6DirectoryDatabase, "Select database", Nothing)
    End If

    ' A blank name here means the picker was cancelled or returned nothing.
    If String.IsNullOrWhiteSpace(databaseName) Then
      Me.Close()
    Else
      Me.AddToStatus(GeneralResources.SelectedDatabaseColonText & databaseName)

      Dim db As New MyriadDatabase(Nothing, My.Application.SharedSettings.FileLocations, My.Application.DirectoryDatabase)
      If Await db.OpenDatabaseAsync(databaseName, db.FileLocations.SqlConnectionSettings.ConnectionString, New OpenDatabaseParams(False, False)) = True Then
        Try
          ' Only locations flagged for remote access and of the playout or media engine software
          ' types are offered.
          Dim locs As List(Of LocationInfo) = Await db.ReadLocationInfosAsync(New MyriadDatabase.ReadLocationParams With {.ShowInRemoteOnly = True, .SoftwareTypes = New List(Of LocationInfo.SoftwareTypeEnum) From {LocationInfo.SoftwareTypeEnum.MyriadPlayout, LocationInfo.SoftwareTypeEnum.MyriadMediaEngine}})
          If locs Is Nothing OrElse locs.Count = 0 Then
            MessageBox.Show(MyriadRemote6.Core.My.Resources.RESStringResources.NoPlayoutLocationsEnabledForRemoteAccessText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Me.Close()
            Return
          End If
          Dim locationId As Integer = SelectLocationWindow.Show(Me, locs, New SelectLocationWindow.SelectLocationParams())
          ' A negative id is treated as the location picker being cancelled.
          If locationId < 0 Then
            Me.Close()
            Return
          End If
          ' Maps the chosen id back to its entry; if no entry matches, the message below is shown
          ' and the window closes.
          Dim loc As LocationInfo = (From p In locs Where p.LocationId = locationId Select p).FirstOrDefault

          If loc Is Nothing Then
            MessageBox.Show(MyriadRemote6.Core.My.Resources.RESStringResources.SelectedLocationsCouldNotBeFoundText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Me.Close()
            Return
          End If
          Me.LocationTextBlock.Text = loc?.LocationName & ""
          Me.AddToStatus(String.Format(RemoteResources.SelectedLocationValueText, loc.LocationName))
          ' The client is created only once a location is known, and the WithEvents field attaches
          ' the state handlers to it.
          Me._PlayoutConnection = New PlayoutManagerClient(MyriadCore6.Connections.ClientApplicationTypeEnum.MyriadRES6, loc.SoftwareType)
          Dim connectResult = Await Me._PlayoutConnection.ConnectAsync(loc.GetSuggestedNetworkConnectionAddress, False)
          Me.AddToStatus(String.Format(RemoteResources.ConnectionResultValueText, connectResult.ToString))
        Catch ex As Exception
          Me.AddToStatus(String.Format(RemoteResources.ConnectionResultValueText, ex.Message))
        Finally
          ' The Returns inside the Try still pass through here, so the database is closed on every
          ' path after it opened.
          db.CloseDatabase()
        End Try
      Else
        Me.Close()
      End If
    End If
  End Sub

End Class
