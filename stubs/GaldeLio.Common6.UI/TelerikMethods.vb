' Stand-in for GaldeLio.Common6.UI's theme helper: the Telerik themes are not available here, so a
' requested theme is recorded but not applied, and the windows keep the standard WPF look.
Partial Public Class TelerikMethods

  Public Enum ThemeEnum
    Light
    Dark
    Fluent
  End Enum

  Public Shared ReadOnly Property Current As New TelerikMethods

  Public Property RequestedTheme As ThemeEnum = ThemeEnum.Light
  ''' <summary>The windows' scale: the standard look is at 1.</summary>
  Public ReadOnly Property Scale As Double = 1.0

  Public Shared Sub SetTheme(theme As ThemeEnum, dictionaries As ICollection(Of ResourceDictionary))
    Current.RequestedTheme = theme
    Append($"Theme {theme} requested; no theme dictionaries are available", DebugMode.Verbose, DebugIndent.None)
  End Sub

  ''' <summary>True only when a dark theme is in force, which the stand-in never applies.</summary>
  Public ReadOnly Property IsDarkTheme As Boolean
    Get
      Return False
    End Get
  End Property

End Class
