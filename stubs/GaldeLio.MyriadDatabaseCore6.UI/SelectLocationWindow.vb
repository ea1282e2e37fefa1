' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's station picker.
Imports System.Windows.Controls
Imports GaldeLio.MyriadCore6.CoreClasses

Partial Public Class SelectLocationWindow

  Partial Public Class SelectLocationParams
  End Class

  ''' <summary>The chosen location's id; -1 when cancelled.</summary>
  Public Shared Function Show(owner As Window, locations As List(Of LocationInfo), params As SelectLocationParams) As Integer
    Dim list As New ComboBox With {.ItemsSource = locations, .DisplayMemberPath = NameOf(LocationInfo.LocationName), .SelectedIndex = 0}
    If Not DialogBuilder.ShowInputDialog(owner, "Select location", "Location", list) OrElse list.SelectedItem Is Nothing Then Return -1
    Return DirectCast(list.SelectedItem, LocationInfo).LocationId
  End Function

End Class
