' Stand-in for Telerik's RadExpander (Telerik is not served here): the WPF Expander.
Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadExpander
    Inherits System.Windows.Controls.Expander
  End Class
End Namespace
