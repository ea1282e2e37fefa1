' Stand-in for the GaldeLio libraries' result classes (the GaldeLio libraries can't be had): a call's
' value plus a failure message or exception.
Partial Public MustInherit Class ResultBase

  Public Property FailMessage As String = ""
  Public Property Exception As Exception

  ''' <summary>The failure message, else the exception's message, else "".</summary>
  Public Function FailOrExceptionMessage() As String
    If FailMessage > "" Then Return FailMessage
    Return If(Exception?.Message, "")
  End Function

End Class

Partial Public Class ObjectResult(Of T)
  Inherits ResultBase

  Public Property Result As T

  Public Sub New()
  End Sub

  Public Sub New(value As T)
    Result = value
  End Sub

  Public Sub New(failMessage As String, ex As Exception)
    Me.FailMessage = failMessage
    Exception = ex
  End Sub

  ''' <summary>Carries another result's failure on.</summary>
  Public Sub New(other As ResultBase)
    If other Is Nothing Then
      FailMessage = "No result."
    Else
      FailMessage = other.FailMessage
      Exception = other.Exception
    End If
  End Sub

End Class

Partial Public Class Result(Of T)
  Inherits ObjectResult(Of T)

  Public Sub New()
  End Sub

  Public Sub New(value As T)
    MyBase.New(value)
  End Sub

  Public Sub New(failMessage As String, ex As Exception)
    MyBase.New(failMessage, ex)
  End Sub

End Class

Partial Public Class IntegerResult
  Inherits ObjectResult(Of Integer)

  Public Sub New()
  End Sub

  Public Sub New(value As Integer)
    MyBase.New(value)
  End Sub

  Public Sub New(failMessage As String, ex As Exception)
    MyBase.New(failMessage, ex)
  End Sub

  Public Sub New(other As ResultBase)
    MyBase.New(other)
  End Sub

End Class

Partial Public Class BooleanResult
  Inherits ObjectResult(Of Boolean)
End Class
