' Stand-in for Telerik's RadListBox: the WPF ListBox.
Partial Public Class RadListBox
  Inherits Global.System.Windows.Controls.ListBox
End Class
