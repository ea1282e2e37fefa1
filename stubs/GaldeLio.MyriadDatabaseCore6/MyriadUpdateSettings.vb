' Stand-in for GaldeLio.MyriadDatabaseCore6's update settings (kept with the tools' shared settings).
Imports GaldeLio.Common6.Updates

Partial Public Class MyriadUpdateSettings

  Partial Public Class UpdateSettingsClass
    Public Property IsEnabled As Boolean = True
    Public Property IncludeAlpha As Boolean
    Public Property IncludeBeta As Boolean
    Public Property CheckFrequency As CheckFrequencyEnum = CheckFrequencyEnum.OnStartResultsImmediately

    ''' <summary>The app cast of the product, on the track the settings choose.</summary>
    Public Function GetAppCastUrl(productId As String) As String
      Dim track = If(IncludeAlpha, "alpha", If(IncludeBeta, "beta", "release"))
      Return $"https://updates.galdelio.example/{productId}/appcast-{track}.xml"
    End Function

    Public Function GetCheckFrequencyInterval() As TimeSpan
      Return TimeSpan.FromDays(1)
    End Function
  End Class

  Public Property IsSettingsConfigured As Boolean
  Public Property Settings As New UpdateSettingsClass

End Class
