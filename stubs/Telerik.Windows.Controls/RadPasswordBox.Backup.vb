' Stand-in for Telerik's RadPasswordBox: a TextBox-like box over the WPF PasswordBox.
Partial Public Class RadPasswordBox
  Inherits Global.System.Windows.Controls.ContentControl

  Private ReadOnly _box As New Global.System.Windows.Controls.PasswordBox

  Public Sub New()
    Content = _box
  End Sub

  Public Property Password As String
    Get
      Return _box.Password
    End Get
    Set(value As String)
      _box.Password = If(value, "")
    End Set
  End Property
End Class
