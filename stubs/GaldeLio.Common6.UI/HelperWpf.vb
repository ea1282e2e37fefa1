' Stand-in for GaldeLio.Common6.UI's HelperWpf namespace (the GaldeLio library can't be had): the same
' window helpers as GeneralUICode, under the name the callers use.
Imports GaldeLio.Common6.UI

Namespace Global.HelperWpf
  Partial Public Module HelperWpfFunctions

    Public Sub SetFrameworkElementCulture(element As FrameworkElement)
      GeneralUICode.SetFrameworkElementCulture(element)
    End Sub

    Public Sub RaiseAllDelegateCommandCanExecutes(source As Object)
      GeneralUICode.RaiseAllDelegateCommandCanExecutes(source)
    End Sub

    Public Sub RemoveWindowControlBoxes(window As Window)
      GeneralUICode.RemoveWindowControlBoxes(window)
    End Sub

  End Module
End Namespace
