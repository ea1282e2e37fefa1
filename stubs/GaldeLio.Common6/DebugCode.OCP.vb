' Stand-in for GaldeLio.Common6's debug log (see DebugCode.vb): the forms OCP calls.
Partial Public Module DebugCode

  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean) As String
    Return ReportError(action, ex, silentMode, False)
  End Function

  Public Sub Append(message As String)
    Append(message, DebugMode.Normal, DebugIndent.None)
  End Sub

  Public Sub EnterMethod2(mode As DebugMode, message As String)
    Append($"Enter {message}", mode, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod2(mode As DebugMode, message As String)
    Append($"Exit {message}", mode, DebugIndent.Outdent)
  End Sub

End Module

Partial Public Module DebugCode

  Public Sub EnterMethod2(mode As DebugMode, message As String, methodName As String, fileName As String, lineNumber As Integer)
    Append($"Enter {methodName} {message}", mode, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod2(mode As DebugMode, message As String, methodName As String, fileName As String, lineNumber As Integer)
    Append($"Exit {methodName} {message}", mode, DebugIndent.Outdent)
  End Sub

  Public Function ReportError(action As String, details As String, silentMode As Boolean) As String
    Append($"Error {action}: {details}", DebugMode.Error, DebugIndent.None)
    Return $"{action}: {details}"
  End Function

End Module

''' <summary>Shows the wait cursor until disposed.</summary>
Partial Public Class WaitCursor
  Implements IDisposable

  Private ReadOnly _Previous As System.Windows.Input.Cursor = System.Windows.Input.Mouse.OverrideCursor

  Public Sub New()
    System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    System.Windows.Input.Mouse.OverrideCursor = _Previous
  End Sub

End Class
