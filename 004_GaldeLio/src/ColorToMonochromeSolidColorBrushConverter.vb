Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
''' <summary>
''' Converts Color to a monochrome SolidColorBrush.
''' </summary>
Public Class ColorToMonochromeSolidColorBrushConverter
  Implements IValueConverter

  ''' <summary>
  ''' Converts Color to a monochrome SolidColorBrush.
  ''' </summary>
  ''' <param name="value">
  ''' The source data being passed to the target.
  ''' Must be a Color struct, otherwise it is returned unchanged.
  ''' </param>
  ''' <param name="targetType">
  ''' The type of data expected by the target dependency property. 
  ''' In our case it's SolidColorBrush.
  ''' </param>
  ''' <param name="parameter">This converter doesn't support converter parameter.</param>
  ''' <param name="culture">Specific culture to be used by converter.</param>
  ''' <returns>
  ''' Converted value to be passed to the target dependency property;
  ''' monochrome SolidColorBrush instance with color created from given RGB values.
  ''' </returns>
  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    If TypeOf (value) Is Color Then
      Dim baseColor As Color = CType(value, Color)
      ' This is a plain average of the channels, not a luminance weighting: R=255, G=0, B=0 gives
      ' 255/3 = 85. CInt on the first term makes the sum an Integer, so a total of 765 cannot
      ' overflow Byte.
      Dim monochrome As Integer = CInt((CInt(baseColor.R) + baseColor.G + baseColor.B) / 3.0)
      ' New Color() starts with every channel at zero, so A is copied explicitly below to keep the
      ' original transparency.
      Dim monoColor As New Color()

      monoColor.R = CByte(monochrome)
      monoColor.G = CByte(monochrome)
      monoColor.B = CByte(monochrome)
      monoColor.A = baseColor.A

      Return New SolidColorBrush(monoColor)
    Else
      Return value
    End If
  End Function

  ''' <summary>
  ''' Does not interchange anything and returns given value directly.
  ''' </summary>
  ''' <param name="value">Value to return directly.</param>
  ''' <param name="targetType">Not used by converter.</param>
  ''' <param name="parameter">This converter doesn't support converter parameter.</param>
  ''' <param name="culture">Not used by converter.</param>
  ''' <returns>Value given by value parameter.</returns>
  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return value
  End Function
End Class
