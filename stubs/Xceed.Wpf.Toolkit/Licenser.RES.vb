' Stand-in for Xceed.Wpf.Toolkit's Licenser (not served here): holds the key the program sets.
Partial Public Class Licenser
  Public Shared Property LicenseKey As String
End Class
