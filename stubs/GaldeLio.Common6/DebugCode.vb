' Stand-in for GaldeLio.Common6's debug log (the GaldeLio library can't be had): it writes the
' trace lines to System.Diagnostics.Trace; ReportError only logs, it shows no message box.
Public Enum DebugMode
  [Error]
  Normal
  Full
  Verbose
End Enum

Public Enum DebugIndent
  None
  Indent
  Outdent
End Enum

Partial Public Module DebugCode

  Public Sub EnterMethod(Optional message As String = "")
    Append($"Enter {message}", DebugMode.Full, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod(Optional message As String = "")
    Append($"Exit {message}", DebugMode.Full, DebugIndent.Outdent)
  End Sub

  Public Sub Append(message As String, mode As DebugMode, indent As DebugIndent)
    Trace.WriteLine($"{Date.Now:HH:mm:ss.fff} [{mode}] {message}")
  End Sub

  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean, logOnly As Boolean) As String
    Append($"Error {action}: {ex?.Message}", DebugMode.Error, DebugIndent.None)
    Return $"{action}: {ex?.Message}"
  End Function

End Module
