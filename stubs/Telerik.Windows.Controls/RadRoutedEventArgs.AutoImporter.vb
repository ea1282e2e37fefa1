' Stand-in for Telerik UI for WPF's routed event arguments (Telerik is not served here).
Imports System.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows

  Partial Public Class RadRoutedEventArgs
    Inherits RoutedEventArgs

    Public Sub New(routedEvent As RoutedEvent, source As Object)
      MyBase.New(routedEvent, source)
    End Sub
  End Class

End Namespace
