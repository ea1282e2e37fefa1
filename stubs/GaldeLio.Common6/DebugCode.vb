' Stand-in for GaldeLio.Common6's debug log (the GaldeLio library can't be had): it writes the
' trace lines to System.Diagnostics.Trace. ReportError logs the error and, with neither silentMode nor
' logOnly set and a WPF application running, also shows it in a message box on the UI thread; with no
' application (the tests under Mono) it only logs.
Public Enum DebugMode
  [Error]
  Normal
  Full
  Verbose
  Detailed
  Trace
  Sync
  Notice
  Important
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
    Dim message = $"Error {action}: {ex?.Message}"
    Append(message, DebugMode.Error, DebugIndent.None)
    If Not silentMode AndAlso Not logOnly Then ShowError(message)
    Return message
  End Function

  ''' <summary>Shows the message on the running WPF application's UI thread, found by reflection so that
  ''' nothing of WPF is touched where no application runs (Mono has no PresentationFramework).</summary>
  Private Sub ShowError(message As String)
    Dim wpf = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = "PresentationFramework")
    Dim app As Object = wpf?.GetType("System.Windows.Application").GetProperty("Current").GetValue(Nothing)
    If app Is Nothing Then Return
    Dim show = wpf.GetType("System.Windows.MessageBox").GetMethod("Show", {GetType(String), GetType(String)})
    app.Dispatcher.Invoke(New Action(Sub() show.Invoke(Nothing, {message, "Error"})))
  End Sub

End Module
