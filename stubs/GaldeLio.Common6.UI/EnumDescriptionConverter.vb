' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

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
