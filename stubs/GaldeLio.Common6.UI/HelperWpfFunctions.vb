' Stand-in for GaldeLio.Common6.UI's HelperWpf functions (GaldeLio library, can't be had): window
' and command helpers the OCP windows call.
Imports System.Windows
Imports System.Windows.Media

Namespace Global.HelperWpf

  Partial Public Module HelperWpfFunctions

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
