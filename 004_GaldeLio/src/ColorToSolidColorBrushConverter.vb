Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
''' <summary>
''' Converts Color to SolidColorBrush and vice versa.
''' </summary>
Public Class ColorToSolidColorBrushConverter
  Implements IValueConverter

  ''' <summary>
  ''' Converts source Color value to target SolidColorBrush value.
  ''' </summary>
  ''' <param name="value">
  ''' The source data being passed to the target. 
  ''' Must be a Color struct.
  ''' </param>
  ''' <param name="targetType">
  ''' The type of data expected by the target dependency property. 
  ''' In our case it's SolidColorBrush.
  ''' </param>
  ''' <param name="parameter">This converter doesn't support converter parameter.</param>
  ''' <param name="culture">Specific culture to be used by converter.</param>
  ''' <returns>
  ''' Converted value to be passed to the target dependency property; 
  ''' SolidColorBrush instance with passed Color.
  ''' </returns>
  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    ' Nothing stays Nothing. Any other value must be a Color, because the cast below does not
    ' check.
    If value Is Nothing Then Return Nothing

    Dim sourceColor As Color = CType(value, Color)

    ' Each call creates a new brush, so targets never share one instance from here.
    Return New SolidColorBrush(sourceColor)
  End Function

  ''' <summary>
  ''' Converts target SolidColorBrush value back to source Color value.
  ''' </summary>
  ''' <param name="value">
  ''' In our case only instances of SolidColorBrush expected. 
  ''' </param>
  ''' <param name="targetType">Not used by converter.</param>
  ''' <param name="parameter">This converter doesn't support converter parameter.</param>
  ''' <param name="culture">Specific culture to be used by converter.</param>
  ''' <returns>
  ''' Converted value to be passed back to the source dependency property; 
  ''' Color struct value of type SolidColorBrush passed by parameter value.
  ''' </returns>
  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' Only Color is returned, so the brush's Opacity and transforms are lost on the way back.
    Dim brush As SolidColorBrush = TryCast(value, SolidColorBrush)

    ' Values that are not a SolidColorBrush, including gradient brushes, are returned as given.
    If brush IsNot Nothing Then
      Return brush.Color
    Else
      Return value
    End If
  End Function
End Class
