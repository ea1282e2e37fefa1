' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's station chooser: ticks stations of the database's
' station list; none ticked means any station.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MultiSelectStationWindow
  Public Class MultiSelectStationParams
    Public Property AnyStation As Boolean
    Public Property SelectedStationIds As New List(Of Integer)
  End Class

  ''' <summary>The ticked station ids (empty for any station), Nothing when cancelled.</summary>
  Public Shared Function Show(owner As Window, database As MyriadDatabase, filter As Object, params As MultiSelectStationParams) As List(Of Integer)
    Dim stations = database.ReadStationInfos(filter, True, False)
    Dim list As New ListBox With {.SelectionMode = SelectionMode.Multiple, .ItemsSource = stations, .MinHeight = 150}
    For Each s In stations.Where(Function(x) Not params.AnyStation AndAlso params.SelectedStationIds.Contains(x.StationId))
      list.SelectedItems.Add(s)
    Next
    If Not Common6.UI.DialogBuilder.ShowInputDialog(owner, "Stations", "Choose the stations (none for any station):", list) Then Return Nothing
    Return list.SelectedItems.Cast(Of StationInfo).Select(Function(s) s.StationId).ToList
  End Function
End Class
