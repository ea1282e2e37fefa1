' Stand-in for GaldeLio.Common6.UI's GoodInputbox (GaldeLio library): a dialog asking for one line of text.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class GoodInputBoxParams

  Public Enum ValidCharsEnum
    All
  End Enum

  Public Sub New(validChars As ValidCharsEnum)
    Me.ValidChars = validChars
  End Sub

  Public ReadOnly Property ValidChars As ValidCharsEnum

End Class
