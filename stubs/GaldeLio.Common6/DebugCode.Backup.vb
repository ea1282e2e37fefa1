' Stand-in for GaldeLio.Common6's debug log: the forms the Playout Backup calls.
Partial Public Module DebugCode

  Public Sub Append(mode As DebugMode, message As String)
    Append(message, mode, DebugIndent.None)
  End Sub

  Public Sub Append(format As String, ParamArray args As Object())
    Append(String.Format(format, args), DebugMode.Full, DebugIndent.None)
  End Sub

  Public Sub Append(level As Integer, message As String)
    Append(message, CType(level, DebugMode), DebugIndent.None)
  End Sub

  Public Sub Append2(mode As DebugMode, message As String)
    Append(message, mode, DebugIndent.None)
  End Sub

  Public Sub AppendException(ex As Exception)
    Append($"Exception: {ex}", DebugMode.Error, DebugIndent.None)
  End Sub

  ''' <summary>Returns the debug level in force.</summary>
  Public Function EnterMethod(format As String, ParamArray args As Object()) As DebugMode
    EnterMethod(String.Format(format, args))
    Return DebugMode.Full
  End Function

  Public Sub ExitMethod(format As String, ParamArray args As Object())
    ExitMethod(String.Format(format, args))
  End Sub

  Public Sub EnterMethod2(mode As DebugMode, className As String, methodName As String, file As String, line As Integer)
    Append($"Enter {className}.{methodName} ({file}:{line})", mode, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod2(mode As DebugMode, className As String, methodName As String, file As String, line As Integer)
    Append($"Exit {className}.{methodName} ({file}:{line})", mode, DebugIndent.Outdent)
  End Sub

End Module
