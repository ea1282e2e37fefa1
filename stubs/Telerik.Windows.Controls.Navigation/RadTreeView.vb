' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Navigation.dll
' (and the ribbon) that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  ''' <summary>A tree view that also raises SelectionChanged when its selected item changes.</summary>
  Partial Public Class RadTreeView
    Inherits TreeView

    Public Event SelectionChanged As SelectionChangedEventHandler

    Protected Overrides Sub OnSelectedItemChanged(e As RoutedPropertyChangedEventArgs(Of Object))
      MyBase.OnSelectedItemChanged(e)
      RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Primitives.Selector.SelectionChangedEvent,
        If(e.OldValue Is Nothing, New Object() {}, {e.OldValue}), If(e.NewValue Is Nothing, New Object() {}, {e.NewValue})))
    End Sub

  End Class

End Namespace
