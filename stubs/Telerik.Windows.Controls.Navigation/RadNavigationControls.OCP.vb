' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Navigation.dll
' (and the ribbon) that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadMenu
    Inherits Menu
  End Class

  ''' <summary>A menu item whose Click is raised with Telerik's RadRoutedEventArgs.</summary>
  Partial Public Class RadMenuItem
    Inherits MenuItem

    Public Shadows Event Click(sender As Object, e As Global.Telerik.Windows.RadRoutedEventArgs)

    Protected Overrides Sub OnClick()
      MyBase.OnClick()
      RaiseEvent Click(Me, New Global.Telerik.Windows.RadRoutedEventArgs(MenuItem.ClickEvent, Me))
    End Sub

  End Class

  ''' <summary>A context menu set with the attached RadContextMenu.ContextMenu; UIElement is the element it belongs to.</summary>
  Partial Public Class RadContextMenu
    Inherits ContextMenu

    Public Shared ReadOnly ContextMenuProperty As DependencyProperty = DependencyProperty.RegisterAttached("ContextMenu", GetType(RadContextMenu), GetType(RadContextMenu),
      New PropertyMetadata(Nothing, Sub(d, e)
                                      Dim menu = CType(e.NewValue, RadContextMenu)
                                      If menu IsNot Nothing Then menu.UIElement = CType(d, UIElement)
                                      CType(d, FrameworkElement).ContextMenu = menu
                                    End Sub))

    Public Shared Function GetContextMenu(element As DependencyObject) As RadContextMenu
      Return CType(element.GetValue(ContextMenuProperty), RadContextMenu)
    End Function

    Public Shared Sub SetContextMenu(element As DependencyObject, value As RadContextMenu)
      element.SetValue(ContextMenuProperty, value)
    End Sub

    Public Property UIElement As UIElement

  End Class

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

  Partial Public Class RadTreeViewItem
    Inherits TreeViewItem
    Public Property DefaultImageSrc As Object
  End Class

  Partial Public Class RadTabControl
    Inherits TabControl
  End Class

  Partial Public Class RadTabItem
    Inherits TabItem
  End Class

  Partial Public Class RadToolBar
    Inherits ToolBar
  End Class

  Partial Public Class RadRibbonView
    Inherits ItemsControl
  End Class

  Partial Public Class RadRibbonTab
    Inherits HeaderedItemsControl
  End Class

  Partial Public Class RadRibbonGroup
    Inherits HeaderedItemsControl
  End Class

End Namespace
