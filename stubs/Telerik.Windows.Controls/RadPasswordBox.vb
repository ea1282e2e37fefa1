' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.dll that
' OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

''' <summary>A password box: the Password of the WPF PasswordBox it shows.</summary>
Partial Public Class RadPasswordBox
  Inherits ContentControl

  Private ReadOnly _Box As New PasswordBox

  Public Sub New()
    Content = _Box
  End Sub

  Public Property Password As String
    Get
      Return _Box.Password
    End Get
    Set(value As String)
      _Box.Password = If(value, "")
    End Set
  End Property

End Class
