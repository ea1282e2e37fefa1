' Stand-in for the Extended WPF Toolkit's licenser (not served here): keeps the key it is given.
Partial Public Class Licenser
  Public Shared Property LicenseKey As String
End Class
