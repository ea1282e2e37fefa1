' Stand-in for GaldeLio.MyriadCore6's ApplicationVersion (the GaldeLio library can't be had).
Namespace CoreClasses
  Partial Public Class ApplicationVersion
    Public Property AssemblyVersion As Version
  End Class
End Namespace
