' Stand-in for GaldeLio.Common6.UI's CommonResources (GaldeLio library's common strings).
Partial Public Class CommonResources
  Public Shared ReadOnly Property Password As String = "Password"
  Public Shared ReadOnly Property Add As String = "Add"
  Public Shared ReadOnly Property [String] As String = "String"
  Public Shared ReadOnly Property File As String = "File"
  Public Shared ReadOnly Property Delete As String = "Delete"
  Public Shared ReadOnly Property OK As String = "OK"
  Public Shared ReadOnly Property Cancel As String = "Cancel"
End Class
