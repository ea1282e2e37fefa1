' Stand-in for GaldeLio.MyriadMediaEngineCore6.UI's shared UI settings.
Partial Public Class MediaEngCoreUIShared
  Public Shared Property DebugMode As DebugMode
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub
  ''' <summary>Gives the window the current theme's colours (the stand-in applies the dark background only when dark).</summary>
  Public Shared Sub SetWindowColors(win As Window)
    If Common6.UI.TelerikMethods.Current.IsDarkTheme() Then Common6.UI.BackgroundColourManager.HookWindowForBackground(win)
  End Sub
End Class
