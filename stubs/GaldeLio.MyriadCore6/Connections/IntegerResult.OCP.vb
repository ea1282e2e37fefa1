' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.

Namespace Connections

  Partial Public Class IntegerResult
    Inherits ObjectResult(Of Integer)

    Public Sub New()
    End Sub

    Public Sub New(result As Integer)
      MyBase.New(result)
    End Sub

    ''' <summary>Takes over another result's failure.</summary>
    Public Sub New(other As ResultBase)
      FailMessage = other?.FailMessage
      Exception = other?.Exception
      If other Is Nothing Then FailMessage = "No result."
    End Sub

    Public Sub New(failMessage As String, exception As Exception)
      Me.FailMessage = failMessage
      Me.Exception = exception
    End Sub
  End Class

End Namespace
