' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.
Namespace Connections

  Partial Public Class ResultBase
    Public Property FailMessage As String = ""
    Public Property Exception As Exception

    ''' <summary>The failure message, else the exception's message, else "".</summary>
    Public ReadOnly Property FailOrExceptionMessage As String
      Get
        Return If(FailMessage > "", FailMessage, If(Exception?.Message, ""))
      End Get
    End Property
  End Class

  Partial Public Class ObjectResult(Of T)
    Inherits ResultBase
    Public Property Result As T

    Public Sub New()
    End Sub

    Public Sub New(result As T)
      Me.Result = result
    End Sub
  End Class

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

  Partial Public Class BooleanResult
    Inherits ObjectResult(Of Boolean)
  End Class

  Partial Public Module ResponseFunctions
    ''' <summary>True for a result without failure (and, for a Boolean result, True).</summary>
    Public Function IsSuccess(result As ResultBase) As Boolean
      If result Is Nothing OrElse result.FailOrExceptionMessage > "" Then Return False
      Return Not (TypeOf result Is BooleanResult) OrElse CType(result, BooleanResult).Result
    End Function
  End Module

End Namespace
