' Stand-in for GaldeLio's directory audit event: the members the AutoImporter calls.
Partial Public Class EventItem
  Public Property ContactReference As Integer
  Public Property Description As String
End Class
