' Stand-in for GaldeLio.MyriadSyncCore6: a media item's id with its change or deletion time.
Public Class MediaItemModifiedInfo
  Public Property MediaId As Integer
  Public Property LastModifiedUtc As Date

  Public Overrides Function Equals(obj As Object) As Boolean
    Dim other = TryCast(obj, MediaItemModifiedInfo)
    Return other IsNot Nothing AndAlso other.MediaId = MediaId
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return MediaId
  End Function
End Class

Public Class MediaItemDeletedInfo
  Public Property MediaId As Integer
  Public Property DeletedDateUtc As Date
End Class
