' Stand-in for GaldeLio.Common6's result classes: a value plus a failure message or exception.
Partial Public MustInherit Class ResultBase

  Public Property FailMessage As String = ""
  Public Property Exception As Exception

  Public Function FailOrExceptionMessage() As String
    If FailMessage > "" Then Return FailMessage
    Return If(Exception?.Message, "")
  End Function

End Class
