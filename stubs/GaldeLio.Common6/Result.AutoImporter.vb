' Stand-in for GaldeLio.Common6's result classes: a value of type T or a failure.
Partial Public Class Result(Of T)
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

End Class
