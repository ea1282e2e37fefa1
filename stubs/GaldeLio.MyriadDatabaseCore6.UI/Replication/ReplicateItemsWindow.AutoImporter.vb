' Stand-in for the database library's replication window: the items with a tick box each and their
' replication mode; OK keeps the ticks (the caller replicates the ticked items).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Replication

Namespace Replication

  Partial Public Class ReplicateItemsWindow
    Inherits Window

    Public Property SourceItems As IEnumerable(Of SelectableReplicableItem)
    Public Property ReplicationDirection As ReplicationDirectionEnum

    Public Sub New()
      Width = 480
      Height = 400
      WindowStartupLocation = WindowStartupLocation.CenterOwner
      AddHandler Loaded, AddressOf Window_Loaded
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
      Title = If(ReplicationDirection = ReplicationDirectionEnum.Out, "Upload to remote station", "Download from remote station")
      Dim list As New StackPanel With {.Margin = New Thickness(8)}
      For Each item In SourceItems
        Dim box As New CheckBox With {.Content = $"{item.Item.Name} ({item.ReplicationMode})", .DataContext = item, .Margin = New Thickness(2)}
        box.SetBinding(CheckBox.IsCheckedProperty, New Binding(NameOf(SelectableReplicableItem.IsSelected)) With {.Mode = BindingMode.TwoWay})
        list.Children.Add(box)
      Next
      Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(8)}
      AddHandler ok.Click, Sub() DialogResult = True
      Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
      buttons.Children.Add(ok)
      buttons.Children.Add(New Button With {.Content = "Cancel", .IsCancel = True, .Width = 80, .Margin = New Thickness(8)})
      Dim panel As New DockPanel
      DockPanel.SetDock(buttons, Dock.Bottom)
      panel.Children.Add(buttons)
      panel.Children.Add(New ScrollViewer With {.Content = list})
      Content = panel
    End Sub

  End Class

End Namespace
