' Stand-in for Telerik UI for WPF's routed event handler.
Namespace Global.Telerik.Windows

  Public Delegate Sub RadRoutedEventHandler(sender As Object, e As RadRoutedEventArgs)

End Namespace
