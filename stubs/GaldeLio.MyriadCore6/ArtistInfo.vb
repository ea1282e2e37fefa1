' Stand-in for GaldeLio.MyriadCore6's artist entry of a log item (Myriad playout core).
Partial Public Class ArtistInfo

  Public Sub New(artistId As Integer, artistName As String)
    Me.ArtistId = artistId
    Me.ArtistName = artistName
  End Sub

  Public Property ArtistId As Integer
  Public Property ArtistName As String

End Class
