' Stand-in for GaldeLio.Common6.UI's HelperWpf namespace (the GaldeLio library can't be had): the same
' window helpers as GeneralUICode, under the name the callers use, and FindParent.
Imports System.Windows.Media
Imports GaldeLio.Common6.UI

Namespace Global.HelperWpf
  Public Module HelperWpfFunctions

    Public Sub SetFrameworkElementCulture(element As FrameworkElement)
      GeneralUICode.SetFrameworkElementCulture(element)
    End Sub

    Public Sub RaiseAllDelegateCommandCanExecutes(source As Object)
      GeneralUICode.RaiseAllDelegateCommandCanExecutes(source)
    End Sub

    Public Sub RemoveWindowControlBoxes(window As Window)
      GeneralUICode.RemoveWindowControlBoxes(window)
    End Sub

    ''' <summary>The nearest visual (or logical) ancestor of the type, or Nothing.</summary>
    Public Function FindParent(Of T As DependencyObject)(child As DependencyObject) As T
      Dim parent = If(TryCast(child, Visual) IsNot Nothing, VisualTreeHelper.GetParent(child), LogicalTreeHelper.GetParent(child))
      While parent IsNot Nothing AndAlso TypeOf parent IsNot T
        parent = If(TryCast(parent, Visual) IsNot Nothing, VisualTreeHelper.GetParent(parent), LogicalTreeHelper.GetParent(parent))
      End While
      Return CType(parent, T)
    End Function

  End Module
End Namespace
