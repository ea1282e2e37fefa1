' Stand-in for Telerik's input controls (Telerik is not served here): WPF text boxes whose Value
' follows the text.
Imports System.Windows
Imports System.Windows.Markup

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadMaskedTextInput
    Inherits System.Windows.Controls.TextBox

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(Value), GetType(String), GetType(RadMaskedTextInput),
      New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) DirectCast(d, RadMaskedTextInput).ShowValue()))

    Public Property Value As String
      Get
        Return CStr(GetValue(ValueProperty))
      End Get
      Set(v As String)
        SetValue(ValueProperty, v)
      End Set
    End Property

    Private Sub ShowValue()
      If Text <> If(Value, "") Then Text = If(Value, "")
    End Sub

    ''' <summary>
    ''' Any typed text becomes Value; unlike Telerik's control, no mask limits or formats it.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(e As System.Windows.Controls.TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      If If(Value, "") <> Text Then Value = Text
    End Sub

  End Class
End Namespace
