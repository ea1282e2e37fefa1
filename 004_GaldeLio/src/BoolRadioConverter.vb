Imports System.Globalization
Imports System.Windows.Data
''' <summary>
''' A Bool valueConverter for radioButtons
''' 
''' For binding to Fields/Properties which are boolean
''' </summary>
Public Class BoolRadioConverter
  Implements IValueConverter

  Public Sub New()
  End Sub

  Public Property Inverse As Boolean
  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

    ' The source must be Boolean or convertible to it; Nothing reads as False.
    Dim isAvailable As Boolean = CType(value, Boolean)
    Return If(Inverse, Not isAvailable, isAvailable)

  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    'Only respond to the true value
    If CType(value, Boolean) = False Then Return Nothing
    ' With Inverse set, a checked button writes False, so one pair of buttons can drive the True
    ' and False values.
    Return Not Inverse
  End Function
End Class
