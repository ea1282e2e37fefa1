' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's replication window (Myriad database UI library):
' lists the items offered for replication, with how each differs, to tick or untick.
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Replication

Namespace Replication

  Partial Public Class ReplicateItemsWindow
    Inherits Window

    Public Property SourceItems As List(Of SelectableReplicableItem)
    Public Property ReplicationDirection As ReplicationDirectionEnum

    Public Sub New()
      Width = 600
      Height = 400
      WindowStartupLocation = WindowStartupLocation.CenterOwner
      Dim grid As New DataGrid With {.AutoGenerateColumns = False, .CanUserAddRows = False}
      grid.Columns.Add(New DataGridCheckBoxColumn With {.Header = "", .Binding = New Data.Binding("IsSelected")})
      grid.Columns.Add(New DataGridTextColumn With {.Header = "Item", .Binding = New Data.Binding("Item.Name"), .IsReadOnly = True, .Width = New DataGridLength(1, DataGridLengthUnitType.Star)})
      grid.Columns.Add(New DataGridTextColumn With {.Header = "Difference", .Binding = New Data.Binding("ReplicationMode"), .IsReadOnly = True})
      AddHandler Loaded, Sub()
                           Title = $"Replicate ({ReplicationDirection})"
                           grid.ItemsSource = SourceItems
                         End Sub
      Common6.UI.DialogBuilder.SetCheckListContent(Me, grid)
    End Sub

  End Class

End Namespace
