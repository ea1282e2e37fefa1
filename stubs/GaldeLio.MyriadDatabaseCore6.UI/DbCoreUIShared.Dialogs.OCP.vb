' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared dialogs (Myriad database UI library): the
' media browser lists the database's media; the social post editor asks for the message; the remote
' connection picker asks for the remote edit server's address.
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections

Partial Public Class DbCoreUIShared

  Private Shared Function Ask(owner As DependencyObject, prompt As String, title As String, ByRef text As String) As Boolean
    Return GoodInputbox.Show(If(owner Is Nothing, Nothing, Window.GetWindow(owner)), prompt, text, "", title, New GoodInputBoxParams(GoodInputBoxParams.ValidCharsEnum.All))
  End Function

  ''' <summary>Shows the database's media (media.json) in a list.</summary>
  Public Shared Sub ShowSharedMediaBrowser(database As MyriadDatabase, stationId As Integer, filter As Object, owner As DependencyObject, mediaId As Integer, contentType As MediaContentTypesEnum)
    Dim file = IO.Path.Combine(database.DataFolder, "media.json")
    Dim items = If(IO.File.Exists(file), Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of MediaItem))(IO.File.ReadAllText(file)), New List(Of MediaItem))
    Dim window As New Window With {.Title = "Media", .Width = 600, .Height = 400, .Owner = If(owner Is Nothing, Nothing, Window.GetWindow(owner)),
      .Content = New DataGrid With {.ItemsSource = items, .IsReadOnly = True}}
    window.Show()
  End Sub

  ''' <summary>Asks for the message to post; False when cancelled.</summary>
  Public Shared Function EditSocialMediaPost(owner As DependencyObject, database As MyriadDatabase, folder As String, user As Object, post As SocialMedia.SocialMediaPostParams) As Boolean
    Dim text = post.MessageToPost
    If Not Ask(owner, "Message to post", "Social media post", text) Then Return False
    post.MessageToPost = text
    Return True
  End Function

  ''' <summary>The remote edit server (address[:port]) the user enters, or Nothing when cancelled.</summary>
  Public Shared Function SelectRemoteDatabaseReplicationConnection(owner As DependencyObject, database As MyriadDatabase,
                                                                   mode As SelectRemoteDatabaseWindow.SelectRemoteDatabaseParams.RemoteDatabaseDisplayModeEnum) As Task(Of RemoteDatabaseSettings)
    Dim address = ""
    If Not Ask(owner, "Remote edit server address (address:port)", "Remote station", address) OrElse String.IsNullOrWhiteSpace(address) Then Return Task.FromResult(Of RemoteDatabaseSettings)(Nothing)
    Return Task.FromResult(New RemoteDatabaseSettings With {.ComputerAddress = address.Trim})
  End Function

End Class

Partial Public Class SelectRemoteDatabaseWindow
  Partial Public Class SelectRemoteDatabaseParams
    Public Enum RemoteDatabaseDisplayModeEnum
      PerformingOCPOutputsReplication
    End Enum
  End Class
End Class

''' <summary>Picks stations from a list (ticked ones are Selected).</summary>
Partial Public Class SelectStationWindow
  Inherits Window

  Public Class SelectStationParams
    Public Property ShowOnAirInformation As Boolean
    Public Property OverrideStationsList As List(Of StationInfo)
    Public Property HideStationIds As List(Of Integer)
  End Class

  Public Class StationItem
    Public Property Selected As Boolean
    Public Property Model As StationInfo
  End Class

  Public ReadOnly Property Stations As List(Of StationItem)

  Public Sub New(database As MyriadDatabase, stationType As StationInfo.StationTypeEnum, params As SelectStationParams)
    Dim infos = If(params?.OverrideStationsList, database.ReadStationInfos(Nothing, True, False).Where(Function(s) s.StationType = stationType).ToList)
    Stations = infos.Where(Function(s) params?.HideStationIds Is Nothing OrElse Not params.HideStationIds.Contains(s.StationId)).
      Select(Function(s) New StationItem With {.Model = s}).ToList
    Title = "Select a station"
    Width = 420
    Height = 400
    WindowStartupLocation = WindowStartupLocation.CenterOwner
    Dim grid As New DataGrid With {.ItemsSource = Stations, .AutoGenerateColumns = False, .CanUserAddRows = False}
    grid.Columns.Add(New DataGridCheckBoxColumn With {.Header = "", .Binding = New Data.Binding("Selected")})
    grid.Columns.Add(New DataGridTextColumn With {.Header = "Station", .Binding = New Data.Binding("Model"), .IsReadOnly = True, .Width = New DataGridLength(1, DataGridLengthUnitType.Star)})
    Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(4), .HorizontalAlignment = HorizontalAlignment.Right}
    AddHandler ok.Click, Sub()
                           grid.CommitEdit(DataGridEditingUnit.Row, True)
                           DialogResult = True
                         End Sub
    Dim panel As New DockPanel
    DockPanel.SetDock(ok, Dock.Bottom)
    panel.Children.Add(ok)
    panel.Children.Add(grid)
    Content = panel
  End Sub

End Class
