' Stand-in for GaldeLio.Common6's debug log: the members the AutoImporter calls.
Partial Public Module DebugCode

  Public Sub Append(message As String)
    Append(message, DebugMode.Normal, DebugIndent.None)
  End Sub

  Public Function ReportError(action As String, ex As Exception, silentMode As Boolean) As String
    Return ReportError(action, ex, silentMode, False)
  End Function

End Module
