' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared dialogs (Myriad database UI library): the
' media picker asks for a media id and reads the item from the database; the media browser lists the
' database's media; the social post editor asks for the message.
Imports System.Windows
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections
Imports GaldeLio.Common6.UI
Imports System.Windows.Controls
Imports GaldeLio.MyriadCore6

Partial Public Class DbCoreUIShared

  ''' <summary>The media item whose id the user enters, or Nothing (cancelled or not found).</summary>
  Public Shared Function BrowseForMediaItem(database As MyriadDatabase, stationId As Integer, filter As Object, owner As DependencyObject,
                                            mediaId As Integer, contentType As MediaContentTypesEnum) As MediaItem
    Dim text = If(mediaId > 0, mediaId.ToString, "")
    If Not GaldeLio.Common6.UI.GoodInputbox.Show(Window.GetWindow(owner), "Media id", text, text, "Browse for a media item",
                                                 New GaldeLio.Common6.UI.GoodInputBoxParams(GaldeLio.Common6.UI.GoodInputBoxParams.ValidCharsEnum.All)) Then Return Nothing
    Dim id As Integer
    If Not Integer.TryParse(text, id) Then Return Nothing
    Return database.Media.ReadItem(id, database.GetStationAttributesId(stationId))
  End Function

  ''' <summary>The media item dragged, when the data is one.</summary>
  Public Shared Function GetMediaItemFromObject(data As Object) As MediaItem
    Return TryCast(data, MediaItem)
  End Function


  Private Shared Function Ask(owner As DependencyObject, prompt As String, title As String, ByRef text As String) As Boolean
    Return GoodInputbox.Show(If(owner Is Nothing, Nothing, Window.GetWindow(owner)), prompt, text, text, title, New GoodInputBoxParams(GoodInputBoxParams.ValidCharsEnum.All))
  End Function

  ''' <summary>Asks for the message to post; False when cancelled.</summary>
  Public Shared Function EditSocialMediaPost(owner As DependencyObject, database As MyriadDatabase, folder As String, user As Object, post As SocialMedia.SocialMediaPostParams) As Boolean
    Dim text = post.MessageToPost
    If Not Ask(owner, "Message to post", "Social media post", text) Then Return False
    post.MessageToPost = text
    Return True
  End Function

End Class
