' Stand-in for Telerik UI for WPF (not served): the arguments of a Telerik selection change.
Imports System.Collections

Partial Public Class SelectionChangeEventArgs
  Inherits Global.Telerik.Windows.RadRoutedEventArgs

  Public Sub New(addedItems As IList, removedItems As IList)
    Me.AddedItems = addedItems
    Me.RemovedItems = removedItems
  End Sub

  Public ReadOnly Property AddedItems As IList
  Public ReadOnly Property RemovedItems As IList

End Class
