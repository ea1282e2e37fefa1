' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared dialogs (Myriad database UI library): the
' media browser asks for a media id and reads the item from the database.
Imports System.Windows
Imports GaldeLio.MyriadCore6

Partial Public Class DbCoreUIShared

  ''' <summary>The media item whose id the user enters, or Nothing (cancelled or not found).</summary>
  Public Shared Function BrowseForMediaItem(database As MyriadDatabase, stationId As Integer, filter As Object, owner As DependencyObject,
                                            mediaId As Integer, contentType As MediaContentTypesEnum) As MediaItem
    Dim text = If(mediaId > 0, mediaId.ToString, "")
    If Not GaldeLio.Common6.UI.GoodInputbox.Show(Window.GetWindow(owner), "Media id", text, "", "Browse for a media item",
                                                 New GaldeLio.Common6.UI.GoodInputBoxParams(GaldeLio.Common6.UI.GoodInputBoxParams.ValidCharsEnum.All)) Then Return Nothing
    Dim id As Integer
    If Not Integer.TryParse(text, id) Then Return Nothing
    Return database.Media.ReadItem(id, database.GetStationAttributesId(stationId))
  End Function

  ''' <summary>The media item dragged, when the data is one.</summary>
  Public Shared Function GetMediaItemFromObject(data As Object) As MediaItem
    Return TryCast(data, MediaItem)
  End Function

End Class
