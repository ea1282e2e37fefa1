' Stand-in for GaldeLio.Common6's debug log (see DebugCode.vb): the forms OCP calls.
Partial Public Module DebugCode

  Public Function ReportError(action As String, details As String, silentMode As Boolean) As String
    Append($"Error {action}: {details}", DebugMode.Error, DebugIndent.None)
    Return $"{action}: {details}"
  End Function

End Module
