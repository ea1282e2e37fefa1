' Stand-in for GaldeLio.MyriadDatabaseCore6's output status (Myriad database): what an output
' last sent, or why it failed.
Namespace Outputs

  Partial Public Class OutputStatus

    Public Sub New(code As Integer, description As String, body As String)
      Me.Code = code
      Me.Description = description
      Me.Body = body
    End Sub

    Public ReadOnly Property Code As Integer
    Public ReadOnly Property Description As String
    Public ReadOnly Property Body As String

  End Class

End Namespace
