' Stand-in for GaldeLio.Common6's debug log (see DebugCode.vb): the forms OCP calls (shown too unless silentMode).
Partial Public Module DebugCode

  Public Function ReportError(action As String, details As String, silentMode As Boolean) As String
    Append($"Error {action}: {details}", DebugMode.Error, DebugIndent.None)
    If Not silentMode Then ShowError($"Error {action}: {details}")
    Return $"{action}: {details}"
  End Function

End Module
