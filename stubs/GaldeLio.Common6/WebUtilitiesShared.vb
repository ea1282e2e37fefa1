' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection

Partial Public Class WebUtilitiesShared
  Public Shared ReadOnly Property SharedHttpClient As New Net.Http.HttpClient
End Class
