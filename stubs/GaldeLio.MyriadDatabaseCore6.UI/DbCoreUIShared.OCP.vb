' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared dialogs (Myriad database UI library): the
' media picker asks for a media id and reads the item from the database; the media browser lists the
' database's media; the social post editor asks for the message and the networks (Twitter, Facebook,
' Bluesky, in-app notification) to post it to.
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


  ''' <summary>Asks for the message to post and the networks to post it to; False when cancelled.</summary>
  Public Shared Function EditSocialMediaPost(owner As DependencyObject, database As MyriadDatabase, folder As String, user As Object, post As SocialMedia.SocialMediaPostParams) As Boolean
    Dim message As New TextBox With {.Text = post.MessageToPost, .AcceptsReturn = True, .TextWrapping = TextWrapping.Wrap, .MinHeight = 60}
    Dim networks = {"Twitter", "Facebook", "Bluesky", "In-app notification"}.Select(Function(n) New CheckBox With {.Content = n, .Margin = New Thickness(0, 4, 0, 0)}).ToArray
    networks(0).IsChecked = If(post.PostToTwitter, False)
    networks(1).IsChecked = If(post.PostToFacebook, False)
    networks(2).IsChecked = If(post.PostToBluesky, False)
    networks(3).IsChecked = If(post.InAppNotification, False)
    Dim panel As New StackPanel
    panel.Children.Add(message)
    For Each network In networks
      panel.Children.Add(network)
    Next
    If Not DialogBuilder.ShowInputDialog(If(owner Is Nothing, Nothing, Window.GetWindow(owner)), "Social media post", "Message to post, and the networks to post it to", New ContentControl With {.Content = panel, .Focusable = False}) Then Return False
    post.MessageToPost = message.Text
    post.PostToTwitter = networks(0).IsChecked
    post.PostToFacebook = networks(1).IsChecked
    post.PostToBluesky = networks(2).IsChecked
    post.InAppNotification = networks(3).IsChecked
    Return True
  End Function

End Class
