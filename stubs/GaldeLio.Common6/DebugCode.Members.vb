' Stand-in for GaldeLio.Common6's debug log (the GaldeLio library can't be had): members the programs call.
Partial Public Module DebugCode

  ''' <summary>The current logging level; "/verbose" or "/debug" on the command line raise it (InitDebug).</summary>
  Public Property DebugMode As DebugMode = DebugMode.Normal

  ''' <summary>The settings the libraries take over with their SetDebugMode.</summary>
  Public ReadOnly Property SharedConfig As DebugMode
    Get
      Return DebugMode
    End Get
  End Property

  Public Sub InitDebug(args As List(Of String))
    If args.Any(Function(a) a.Equals("/verbose", StringComparison.OrdinalIgnoreCase)) Then
      DebugMode = DebugMode.Verbose
    ElseIf args.Any(Function(a) a.Equals("/debug", StringComparison.OrdinalIgnoreCase)) Then
      DebugMode = DebugMode.Full
    End If
  End Sub

  Public Sub EnterMethod2(Optional mode As DebugMode = DebugMode.Full, Optional message As String = "")
    Append($"Enter {message}", mode, DebugIndent.Indent)
  End Sub

  Public Sub ExitMethod2(Optional mode As DebugMode = DebugMode.Full, Optional message As String = "")
    Append($"Exit {message}", mode, DebugIndent.Outdent)
  End Sub

  Public Sub AppendException(mode As DebugMode, ex As Exception)
    Append($"Exception: {ex}", mode, DebugIndent.None)
  End Sub

  Public Sub AppendException2(ex As Exception)
    AppendException(DebugMode.Error, ex)
  End Sub

  ''' <summary>Logs the error (shown too unless silentMode, see ReportError in DebugCode.vb) and returns its text.</summary>
  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean) As String
    Dim details = $"{action}: {ex?.Message}"
    Append($"Error {details}", DebugMode.Error, DebugIndent.None)
    If Not silentMode Then ShowError($"Error {details}")
    Return details
  End Function

  Public Sub Append(message As String)
    Append(message, DebugMode.Normal, DebugIndent.None)
  End Sub

  ''' <summary>No debug log file is kept by the stand-in, so file debugging is off.</summary>
  Public ReadOnly Property DebugEnabled As Boolean = False

  Public Function CleanupAsync() As Task
    Return Task.CompletedTask
  End Function

  Public Sub FlushAsyncLogs()
    Trace.Flush()
  End Sub

End Module
