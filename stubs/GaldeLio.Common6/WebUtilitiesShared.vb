' Stand-in for GaldeLio.Common6's WebUtilitiesShared (the GaldeLio library can't be had): the shared HttpClient.
Imports System.Globalization
Imports System.Reflection

Partial Public Class WebUtilitiesShared
  Public Shared ReadOnly Property SharedHttpClient As New Net.Http.HttpClient
End Class
