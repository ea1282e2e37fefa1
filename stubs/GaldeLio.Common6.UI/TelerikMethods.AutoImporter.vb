' Stand-in for GaldeLio.Common6.UI's Telerik theme helper: the stand-in controls are plain WPF, so
' the theme is recorded only; the light theme is always used.
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class TelerikMethods

  Public Enum ThemeEnum
    Fluent
  End Enum

  Public Shared ReadOnly Property Current As New TelerikMethods

  Public Property Theme As ThemeEnum

  Public ReadOnly Property IsDarkTheme As Boolean
    Get
      Return False
    End Get
  End Property

  Public Shared Sub SetTheme(theme As ThemeEnum, dictionaries As ICollection(Of ResourceDictionary))
    Current.Theme = theme
  End Sub

End Class
