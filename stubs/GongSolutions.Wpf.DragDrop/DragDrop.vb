' Stand-in for gong-wpf-dragdrop (not served): an element with DragDrop.IsDropTarget hands WPF drag
' events to its DragDrop.DropHandler as IDropInfo (data, the element as visual target, effects).
Imports System.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("urn:gong-wpf-dragdrop", "GongSolutions.Wpf.DragDrop")>



Partial Public Class DropInfo
  Implements IDropInfo

  Public Sub New(e As DragEventArgs, target As UIElement)
    Dim format = e.Data.GetFormats.FirstOrDefault
    ' Takes the data of the first format offered; gong gives its own drag format's data when
    ' present, and otherwise the IDataObject itself.
    Data = If(format Is Nothing, Nothing, e.Data.GetData(format))
    VisualTarget = target
    ' Gong sets TargetItem to the ItemsControl item under the pointer, not to the element's
    ' DataContext.
    TargetItem = TryCast(target, FrameworkElement)?.DataContext
  End Sub

  Public ReadOnly Property Data As Object Implements IDropInfo.Data
  Public ReadOnly Property TargetItem As Object Implements IDropInfo.TargetItem
  Public ReadOnly Property VisualTarget As UIElement Implements IDropInfo.VisualTarget
  Public Property Effects As DragDropEffects Implements IDropInfo.Effects
  Public Property NotHandled As Boolean Implements IDropInfo.NotHandled
End Class

Partial Public Class DragDrop

  Public Shared ReadOnly IsDropTargetProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsDropTarget", GetType(Boolean), GetType(DragDrop),
    New PropertyMetadata(False, AddressOf IsDropTargetChanged))

  Public Shared ReadOnly DropHandlerProperty As DependencyProperty = DependencyProperty.RegisterAttached("DropHandler", GetType(IDropTarget), GetType(DragDrop))

  Public Shared Function GetIsDropTarget(element As UIElement) As Boolean
    Return CBool(element.GetValue(IsDropTargetProperty))
  End Function

  Public Shared Sub SetIsDropTarget(element As UIElement, value As Boolean)
    element.SetValue(IsDropTargetProperty, value)
  End Sub

  Public Shared Function GetDropHandler(element As UIElement) As IDropTarget
    Return CType(element.GetValue(DropHandlerProperty), IDropTarget)
  End Function

  Public Shared Sub SetDropHandler(element As UIElement, value As IDropTarget)
    element.SetValue(DropHandlerProperty, value)
  End Sub

  Private Shared Sub IsDropTargetChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    Dim element = CType(d, UIElement)
    element.AllowDrop = CBool(e.NewValue)
    RemoveHandler element.DragOver, AddressOf OnDragOver
    RemoveHandler element.Drop, AddressOf OnDrop
    If CBool(e.NewValue) Then
      AddHandler element.DragOver, AddressOf OnDragOver
      AddHandler element.Drop, AddressOf OnDrop
    End If
  End Sub

  Private Shared Sub OnDragOver(sender As Object, e As DragEventArgs)
    Dim handler = GetDropHandler(CType(sender, UIElement))
    ' With no DropHandler set, the event is ignored here; gong falls back to its default drop
    ' handler.
    If handler Is Nothing Then Return
    Dim info As New DropInfo(e, CType(sender, UIElement))
    handler.DragOver(info)
    If Not info.NotHandled Then
      e.Effects = info.Effects
      e.Handled = True
    End If
  End Sub

  Private Shared Sub OnDrop(sender As Object, e As DragEventArgs)
    Dim handler = GetDropHandler(CType(sender, UIElement))
    If handler Is Nothing Then Return
    Dim info As New DropInfo(e, CType(sender, UIElement))
    handler.Drop(info)
    e.Handled = Not info.NotHandled
  End Sub

End Class
