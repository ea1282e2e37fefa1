' Stand-in for Telerik's RadRoutedEventArgs (Telerik is not served here).
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows
  Partial Public Class RadRoutedEventArgs
    Inherits RoutedEventArgs
    Public Sub New(routedEvent As RoutedEvent, source As Object)
      MyBase.New(routedEvent, source)
    End Sub
  End Class
End Namespace
