' Stand-in for GaldeLio.Common6.UI's HelperWpf functions (GaldeLio library, can't be had): window
' and command helpers the OCP windows call.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace Global.HelperWpf

  Partial Public Module HelperWpfFunctions

    <DllImport("user32.dll")>
    Private Function GetWindowLong(hWnd As IntPtr, index As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Private Function SetWindowLong(hWnd As IntPtr, index As Integer, newLong As Integer) As Integer
    End Function

    ''' <summary>Removes the minimise, maximise and close boxes (the system menu) from the window's title bar.</summary>
    Public Sub RemoveWindowControlBoxes(window As Window)
      Const GWL_STYLE As Integer = -16, WS_SYSMENU As Integer = &H80000
      Dim handle = New WindowInteropHelper(window).Handle
      If handle = IntPtr.Zero Then Return
      SetWindowLong(handle, GWL_STYLE, GetWindowLong(handle, GWL_STYLE) And Not WS_SYSMENU)
    End Sub

    ''' <summary>Raises CanExecuteChanged of every DelegateCommand property of the object.</summary>
    Public Sub RaiseAllDelegateCommandCanExecutes(owner As Object)
      For Each p In owner.GetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If p.GetIndexParameters.Length > 0 Then Continue For
        If p.PropertyType Is GetType(Prism.Commands.DelegateCommand) OrElse
          (p.PropertyType.IsGenericType AndAlso p.PropertyType.GetGenericTypeDefinition Is GetType(Prism.Commands.DelegateCommand(Of ))) Then
          Dim command = p.GetValue(owner)
          command?.GetType.GetMethod("RaiseCanExecuteChanged").Invoke(command, Nothing)
        End If
      Next
    End Sub

    Public Sub SetFrameworkElementCulture(element As FrameworkElement)
      element.Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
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
