' Stand-in for GaldeLio.Common6.UI's WPF helpers: the members the Playout Backup calls.
Partial Public Module HelperWpf

  ''' <summary>Calls RaiseCanExecuteChanged on every command property of the object.</summary>
  Public Sub RaiseAllDelegateCommandCanExecutes(owner As Object)
    For Each prop In owner.GetType().GetProperties()
      If prop.GetIndexParameters().Length > 0 OrElse Not GetType(Windows.Input.ICommand).IsAssignableFrom(prop.PropertyType) Then Continue For
      Dim command = prop.GetValue(owner)
      command?.GetType().GetMethod("RaiseCanExecuteChanged", Type.EmptyTypes)?.Invoke(command, Nothing)
    Next
  End Sub

  ''' <summary>Sets the element's language to the current culture.</summary>
  Public Sub SetFrameworkElementCulture(element As Windows.FrameworkElement)
    element.Language = Windows.Markup.XmlLanguage.GetLanguage(Threading.Thread.CurrentThread.CurrentCulture.Name)
  End Sub

  ''' <summary>Leaves only the close box: no minimise or maximise.</summary>
  Public Sub RemoveWindowControlBoxes(window As Windows.Window)
    window.ResizeMode = Windows.ResizeMode.NoResize
  End Sub

End Module
