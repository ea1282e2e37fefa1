' Stand-in for Telerik's input controls (Telerik is not served here): WPF text boxes whose Value
' follows the text.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadNumericUpDown
    Inherits System.Windows.Controls.TextBox

    ''' <summary>
    ''' Unlike Telerik's control, Value is not coerced into Minimum and Maximum when set or typed,
    ''' only clamped on losing focus, and no spin buttons change it.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(NameOf(Value), GetType(Double?), GetType(RadNumericUpDown),
      New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) DirectCast(d, RadNumericUpDown).ShowValue()))

    Public Property Value As Double?
      Get
        Return CType(GetValue(ValueProperty), Double?)
      End Get
      Set(v As Double?)
        SetValue(ValueProperty, v)
      End Set
    End Property

    Public Property Minimum As Double = Double.MinValue
    Public Property Maximum As Double = Double.MaxValue

    Private _Typing As Boolean

    Private Sub ShowValue()
      If _Typing Then Return
      Dim t = If(Value.HasValue, Value.Value.ToString(Globalization.CultureInfo.CurrentCulture), "")
      If Text <> t Then Text = t
    End Sub

    ''' <summary>A number typed in is the value at once (Enter on a dialog's default button sees it).</summary>
    Protected Overrides Sub OnTextChanged(e As System.Windows.Controls.TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      Dim d As Double
      If Double.TryParse(Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, d) AndAlso (Not Value.HasValue OrElse Value.Value <> d) Then
        _Typing = True
        Value = d
        _Typing = False
      End If
    End Sub

    Protected Overrides Sub OnLostFocus(e As RoutedEventArgs)
      MyBase.OnLostFocus(e)
      Dim d As Double
      If Double.TryParse(Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, d) Then
        Value = Math.Min(Maximum, Math.Max(Minimum, d))
      Else
        Value = Nothing
      End If
      ShowValue()
    End Sub

  End Class
End Namespace
