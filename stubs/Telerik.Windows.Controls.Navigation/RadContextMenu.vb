' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Navigation.dll
' (and the ribbon) that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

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

End Namespace
