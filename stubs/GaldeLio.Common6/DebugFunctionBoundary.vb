' Stand-in for GaldeLio.Common6: writes a method's enter and exit lines to the debug log.
Public Class DebugFunctionBoundary
  Implements IDisposable
  Private ReadOnly _name As String

  Public Sub New(className As String, functionName As String)
    _name = $"{className}.{functionName}"
    EnterMethod(_name)
  End Sub

  Public Sub Append(message As String)
    DebugCode.Append($"{_name}: {message}", DebugMode.Full, DebugIndent.None)
  End Sub

  Public Sub AppendException(ex As Exception)
    DebugCode.AppendException(ex)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ExitMethod(_name)
  End Sub
End Class
