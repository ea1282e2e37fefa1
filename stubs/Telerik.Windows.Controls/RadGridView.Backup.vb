Imports System.Windows.Controls
' Stand-in for Telerik's RadGridView: the WPF DataGrid, with Telerik's selection event and columns.
Partial Public Class RadGridView
  Inherits DataGrid

  Public Property ShowGroupPanel As Boolean

  Public Shadows Event SelectionChanged As EventHandler(Of SelectionChangeEventArgs)

  Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
    MyBase.OnSelectionChanged(e)
    RaiseEvent SelectionChanged(Me, New SelectionChangeEventArgs(e.AddedItems, e.RemovedItems))
  End Sub
End Class

Partial Public Class SelectionChangeEventArgs
  Inherits EventArgs
  Public ReadOnly Property AddedItems As IList
  Public ReadOnly Property RemovedItems As IList
  Public Sub New(added As IList, removed As IList)
    AddedItems = added
    RemovedItems = removed
  End Sub
End Class

Partial Public Class GridViewDataColumn
  Inherits DataGridTextColumn
  Public Property DataMemberBinding As Global.System.Windows.Data.BindingBase
    Get
      Return Binding
    End Get
    Set(value As Global.System.Windows.Data.BindingBase)
      Binding = value
    End Set
  End Property
End Class

Partial Public Class GridViewCheckBoxColumn
  Inherits DataGridCheckBoxColumn
  Public Property DataMemberBinding As Global.System.Windows.Data.BindingBase
    Get
      Return Binding
    End Get
    Set(value As Global.System.Windows.Data.BindingBase)
      Binding = value
    End Set
  End Property
End Class
