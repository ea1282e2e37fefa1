' Stand-in for GaldeLio.Common6's debug log: the members the AutoImporter calls.
Partial Public Module DebugCode

  Public Sub Append(message As String)
    Append(message, DebugMode.Normal, DebugIndent.None)
  End Sub

  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean) As String
    Return ReportError(action, ex, silentMode, False)
  End Function

  ''' <summary>No debug log file is kept by the stand-in, so file debugging is off.</summary>
  Public ReadOnly Property DebugEnabled As Boolean = False

  ''' <summary>The debug settings handed on to the libraries' SetDebugMode.</summary>
  Public ReadOnly Property SharedConfig As New List(Of String)

  Public Sub InitDebug(commandLineArgs As List(Of String))
    SharedConfig.Clear()
    SharedConfig.AddRange(commandLineArgs)
  End Sub

  Public Sub EnterMethod2(mode As DebugMode, message As String)
    Append($"Enter {message}", mode, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod2(mode As DebugMode, message As String)
    Append($"Exit {message}", mode, DebugIndent.Outdent)
  End Sub

  Public Function CleanupAsync() As Task
    Return Task.CompletedTask
  End Function

  Public Sub FlushAsyncLogs()
    Trace.Flush()
  End Sub

End Module
