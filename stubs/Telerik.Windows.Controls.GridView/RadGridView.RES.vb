' Stand-in for Telerik's RadGridView (Telerik is not served here): the WPF DataGrid, whose Items raise
' CollectionChanged publicly.
Imports System.Collections.Specialized
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls

  ''' <summary>Columns are its XAML content (Items is the CollectionChanged wrapper below).</summary>
  <ContentProperty("Columns")>
  Partial Public Class RadGridView
    Inherits System.Windows.Controls.DataGrid

    Private _Items As DataItemCollection

    Public Shadows ReadOnly Property Items As DataItemCollection
      Get
        If _Items Is Nothing Then _Items = New DataItemCollection(MyBase.Items)
        Return _Items
      End Get
    End Property

  End Class

  Partial Public Class DataItemCollection
    Private ReadOnly _Items As System.Windows.Controls.ItemCollection

    Friend Sub New(items As System.Windows.Controls.ItemCollection)
      _Items = items
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _Items.Count
      End Get
    End Property

    Public Custom Event CollectionChanged As NotifyCollectionChangedEventHandler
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
