' Stand-in for the media engine's UI helpers: the members the AutoImporter calls.
Imports System.Windows

Partial Public Class MediaEngCoreUIShared

  Public Shared Property DebugConfig As Object

  Public Shared Sub SetDebugMode(config As Object)
    DebugConfig = config
  End Sub

  ''' <summary>The stand-in theme is always light, so windows keep the system colours.</summary>
  Public Shared Sub SetWindowColors(window As Window)
    window.Background = SystemColors.WindowBrush
    window.Foreground = SystemColors.WindowTextBrush
  End Sub

End Class
