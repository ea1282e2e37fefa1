' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

''' <summary>The first letter of the text.</summary>
Partial Public Class FirstLetterConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Dim text = If(value?.ToString, "")
    Return If(text = "", "", text.Substring(0, 1))
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class

''' <summary>An enum value's description text.</summary>
Partial Public Class EnumerationConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return If(TypeOf value Is [Enum], GaldeLio.Common6.EnumFunctions.EnumDescription(CType(value, [Enum])), value)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class

''' <summary>The text in upper case.</summary>
Partial Public Class StringToUpperConverter
  Implements IValueConverter

  Public Shared ReadOnly Property Instance As New StringToUpperConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return If(value?.ToString, "").ToUpper(culture)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class

''' <summary>{CurrentCultureBinding}: the XML language of the current culture.</summary>
Partial Public Class CurrentCultureBinding
  Inherits System.Windows.Markup.MarkupExtension

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return System.Windows.Markup.XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
  End Function

End Class

Namespace Global.GaldeLio.Common6.Converters

  ''' <summary>Visible when the value equals the parameter (or is True when there is none), collapsed otherwise.</summary>
  Partial Public Class ConditionalVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim shown = If(parameter Is Nothing, Equals(value, True), String.Equals(value?.ToString, parameter.ToString, StringComparison.OrdinalIgnoreCase))
      Return If(shown, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Binding.DoNothing
    End Function

  End Class

End Namespace

Namespace Global.HelperWpf

  ''' <summary>An enum value's description text.</summary>
  Partial Public Class EnumDescriptionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Return If(TypeOf value Is [Enum], GaldeLio.Common6.EnumFunctions.EnumDescription(CType(value, [Enum])), value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Binding.DoNothing
    End Function

  End Class

End Namespace
