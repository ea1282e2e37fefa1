' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's station picker (Myriad database UI library).
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections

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
    DialogBuilder.SetCheckListContent(Me, grid)
  End Sub

End Class
