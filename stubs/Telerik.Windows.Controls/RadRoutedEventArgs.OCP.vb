' Stand-in for Telerik UI for WPF (not served): the routed event arguments of Telerik events.
Imports System.Windows

Namespace Global.Telerik.Windows

  Partial Public Class RadRoutedEventArgs
    Inherits RoutedEventArgs

    Public Sub New()
    End Sub

    Public Sub New(routedEvent As RoutedEvent, source As Object)
      MyBase.New(routedEvent, source)
    End Sub

  End Class

End Namespace
