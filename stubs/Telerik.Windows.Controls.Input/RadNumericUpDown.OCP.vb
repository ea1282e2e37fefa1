' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Input.dll
' that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  ''' <summary>A number box: Value follows the text typed (Nothing when it is not a number).</summary>
  Partial Public Class RadNumericUpDown
    Inherits TextBox

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(Value), GetType(Double?), GetType(RadNumericUpDown),
      New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, RadNumericUpDown).ShowValue()))

    Public Property Value As Double?
      Get
        Return CType(GetValue(ValueProperty), Double?)
      End Get
      Set(value As Double?)
        SetValue(ValueProperty, value)
      End Set
    End Property

    Private Sub ShowValue()
      Dim text = If(Value?.ToString, "")
      If Me.Text <> text Then Me.Text = text
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      Dim number As Double
      Value = If(Double.TryParse(Text, number), number, CType(Nothing, Double?))
    End Sub

  End Class

End Namespace
