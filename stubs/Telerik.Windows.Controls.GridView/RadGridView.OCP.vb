' Stand-in for Telerik UI for WPF (not served): RadGridView's scrolling by index, which OCP calls.
Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadGridView
    Public Sub ScrollIndexIntoView(index As Integer)
      If index >= 0 AndAlso index < MyBase.Items.Count Then ScrollIntoView(MyBase.Items(index))
    End Sub

  End Class

End Namespace
