' Stand-in for Telerik UI for WPF (not served): RadGridView as a WPF DataGrid whose selection
' change is raised with Telerik's SelectionChangeEventArgs.
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadGridView
    Inherits DataGrid

    Public Shadows Event SelectionChanged(sender As Object, e As SelectionChangeEventArgs)

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      RaiseEvent SelectionChanged(Me, New SelectionChangeEventArgs(e.AddedItems, e.RemovedItems))
    End Sub

    Public Sub ScrollIndexIntoView(index As Integer)
      If index >= 0 AndAlso index < Items.Count Then ScrollIntoView(Items(index))
    End Sub

  End Class

End Namespace
