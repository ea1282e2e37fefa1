' Stand-in for GaldeLio.Directory6's ProductInfo: how a program names itself to the directory.
Partial Public Class ProductInfo
  Public Sub New(licenseCode As String, productCode As String, applicationName As String, productId As Integer)
    Me.LicenseCode = licenseCode
    Me.ProductCode = productCode
    Me.ApplicationName = applicationName
    Me.ProductId = productId
  End Sub
  Public ReadOnly Property LicenseCode As String
  Public ReadOnly Property ProductCode As String
  Public ReadOnly Property ApplicationName As String
  Public ReadOnly Property ProductId As Integer
End Class
