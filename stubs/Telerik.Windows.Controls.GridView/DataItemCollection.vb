' Stand-in for Telerik's RadGridView (Telerik is not served here): the WPF DataGrid, whose Items raise
' CollectionChanged publicly.
Imports System.Collections.Specialized
Imports System.Windows.Markup

Namespace Global.Telerik.Windows.Controls
  Partial Public Class DataItemCollection
    Implements INotifyCollectionChanged
    Private ReadOnly _Items As System.Windows.Controls.ItemCollection

    Friend Sub New(items As System.Windows.Controls.ItemCollection)
      _Items = items
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _Items.Count
      End Get
    End Property

    Public Custom Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
      AddHandler(value As NotifyCollectionChangedEventHandler)
        AddHandler DirectCast(_Items, INotifyCollectionChanged).CollectionChanged, value
      End AddHandler
      RemoveHandler(value As NotifyCollectionChangedEventHandler)
        RemoveHandler DirectCast(_Items, INotifyCollectionChanged).CollectionChanged, value
      End RemoveHandler
      RaiseEvent(sender As Object, e As NotifyCollectionChangedEventArgs)
      End RaiseEvent
    End Event
  End Class
End Namespace
