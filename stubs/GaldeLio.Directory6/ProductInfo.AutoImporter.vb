' Stand-in for the directory (sign-in) library's ProductInfo: the members the AutoImporter calls.
Imports GaldeLio.Common6

Partial Public Class ProductInfo

  Public Property LicenseName As String
  Public Property LicenseCode As String
  Public Property ApplicationName As String
  Public Property ProductId As Integer

  Public Sub New(licenseName As String, licenseCode As String, applicationName As String, productId As Integer)
    Me.LicenseName = licenseName
    Me.LicenseCode = licenseCode
    Me.ApplicationName = applicationName
    Me.ProductId = productId
  End Sub

End Class
