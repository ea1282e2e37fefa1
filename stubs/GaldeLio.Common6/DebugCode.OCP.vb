' Stand-in for GaldeLio.Common6's debug log (see DebugCode.vb): the forms OCP calls.
Partial Public Module DebugCode

  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean) As String
    ReportError(action, ex, silentMode, False)
    Return $"{action}: {ex?.Message}"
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
