' Stand-in for the Myriad core's connect response.
Imports GaldeLio.Common6

Namespace Connections.Responses
  Partial Public Class ConnectResult
    Inherits Result(Of ConnectResultEnum)

    Public Sub New(result As ConnectResultEnum, failMessage As String)
      Me.Result = result
      Me.FailMessage = failMessage
    End Sub
  End Class
End Namespace
