Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media
''' <summary>
''' Converts Color ('#FFFFFFFF') to SolidColorBrush and vice versa. 
''' Accepts a percentage from 0.0 to 1 as parameter to render transparency in SolidColorBrush.
''' </summary>
Public Class ColorToSolidColorBrushWithAlphaConverter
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
  ''' <param name="parameter">
  ''' Takes a double as parameter to render transparency on target SolidColorBrush.
  ''' </param>
  ''' <param name="culture">Specific culture to be used by converter.</param>
  ''' <returns>
  ''' Converted value to be passed to the target dependency property; 
  ''' SolidColorBrush instance with passed Color and alpha value given by parameter value.
  ''' </returns>
  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    If value Is Nothing Then Return Nothing

    ' Color is a structure, so setting A below changes this copy only, not the bound source.
    Dim sourceColor As Color = CType(value, Color)
    Dim alpha As Double = 0.0

    ' Alpha is applied only for a parameter from 0 to 1, parsed as markup writes it (invariant). 0.5
    ' gives A = CByte(127.5) = 128. 1.5 or "abc" keep the color's own alpha.
    If parameter IsNot Nothing AndAlso Double.TryParse(System.Convert.ToString(parameter, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, alpha) AndAlso alpha >= 0.0 AndAlso alpha <= 1.0 Then
      sourceColor.A = CByte(255 * alpha)
    End If

    Return New SolidColorBrush(sourceColor)
  End Function

  ''' <summary>
  ''' Converts target SolidColorBrush value back to source Color value.
  ''' </summary>
  ''' <param name="value">
  ''' In our case only instances of SolidColorBrush expected. 
  ''' </param>
  ''' <param name="targetType">Not used by converter.</param>
  ''' <param name="parameter">
  ''' Converter parameter not used.
  ''' The target alpha will be handled by the other convert method.
  ''' </param>
  ''' <param name="culture">Specific culture to be used by converter.</param>
  ''' <returns>
  ''' Color struct of the brush.
  ''' </returns>
  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' A brush made by Convert carries its altered A, so converting it back writes that alpha into
    ' the source color.
    Dim brush As SolidColorBrush = TryCast(value, SolidColorBrush)

    If brush IsNot Nothing Then
      Return brush.Color
    Else
      Return value
    End If
  End Function
End Class
