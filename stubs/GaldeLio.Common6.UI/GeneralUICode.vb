' Stand-in for GaldeLio.Common6.UI's window helpers.
Imports System.Reflection

Partial Public Module GeneralUICode

  ''' <summary>Places the window centred over the element's window (once its size is known).</summary>
  Public Sub CenterOverElement(win As Window, element As FrameworkElement)
    Dim target = Window.GetWindow(element)
    If target Is Nothing Then Return
    win.WindowStartupLocation = WindowStartupLocation.Manual
    AddHandler win.Loaded, Sub()
                             win.Left = target.Left + (target.ActualWidth - win.ActualWidth) / 2
                             win.Top = target.Top + (target.ActualHeight - win.ActualHeight) / 2
                           End Sub
  End Sub

  ''' <summary>Raises CanExecuteChanged on every DelegateCommand property of the object.</summary>
  Public Sub RaiseAllDelegateCommandCanExecutes(source As Object)
    For Each p In source.GetType().GetProperties(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
      If p.GetIndexParameters().Length > 0 Then Continue For
      Dim raise = p.PropertyType.GetMethod("RaiseCanExecuteChanged", Type.EmptyTypes)
      If raise Is Nothing OrElse Not p.PropertyType.FullName.StartsWith("Prism.Commands.DelegateCommand") Then Continue For
      Dim command = p.GetValue(source)
      If command IsNot Nothing Then raise.Invoke(command, Nothing)
    Next
  End Sub

  ''' <summary>Formats the element's bindings in the user's culture.</summary>
  Public Sub SetFrameworkElementCulture(element As FrameworkElement)
    element.Language = Markup.XmlLanguage.GetLanguage(Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag)
  End Sub

  <Runtime.InteropServices.DllImport("user32.dll")>
  Private Function GetWindowLong(hWnd As IntPtr, index As Integer) As Integer
  End Function

  <Runtime.InteropServices.DllImport("user32.dll")>
  Private Function SetWindowLong(hWnd As IntPtr, index As Integer, newLong As Integer) As Integer
  End Function

  ''' <summary>Removes the minimise, maximise and close boxes (the system menu) from the window's title bar.</summary>
  Public Sub RemoveWindowControlBoxes(window As Window)
    Const GWL_STYLE As Integer = -16, WS_SYSMENU As Integer = &H80000
    Dim handle = New Interop.WindowInteropHelper(window).Handle
    If handle = IntPtr.Zero Then Return
    SetWindowLong(handle, GWL_STYLE, GetWindowLong(handle, GWL_STYLE) And Not WS_SYSMENU)
  End Sub

End Module
