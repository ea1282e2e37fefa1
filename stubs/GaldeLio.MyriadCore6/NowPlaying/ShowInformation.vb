' Stand-in for GaldeLio.MyriadCore6's show information (Myriad playout core, can't be had):
' the show on air, as the now-playing outputs read it.
Namespace NowPlaying

  Partial Public Class ShowInformation
    Public Property Title As String = ""
    Public Property Presenter As String = ""
    Public Property Description As String = ""
  End Class

End Namespace
