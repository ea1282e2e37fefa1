' Stand-in for GaldeLio.MyriadCore6's replication items (Myriad playout core): an item offered for
' replication, whether it is ticked and how it differs at the other station.
Namespace Replication

  Partial Public Class SelectableReplicableItem

    Public Sub New(item As Object, isSelected As Boolean, mode As ReplicationModeEnum)
      Me.Item = item
      Me.IsSelected = isSelected
      ReplicationMode = mode
    End Sub

    Public ReadOnly Property Item As Object
    Public Property IsSelected As Boolean
    Public Property ReplicationMode As ReplicationModeEnum

  End Class

End Namespace
