' Stand-in for the database library's SelectableReplicableItem: the members the AutoImporter calls.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Replication

Namespace Replication

  Partial Public Class SelectableReplicableItem

    Public Property Item As Object
    Public Property IsSelected As Boolean
    Public Property ReplicationMode As ReplicationModeEnum

    Public Sub New(item As Object, isSelected As Boolean, mode As ReplicationModeEnum)
      Me.Item = item
      Me.IsSelected = isSelected
      ReplicationMode = mode
    End Sub

  End Class

End Namespace
