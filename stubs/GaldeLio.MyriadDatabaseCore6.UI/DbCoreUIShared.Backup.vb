' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's shared media browser: a window listing the media
' store's items, with the given one selected (the real media wall can't be had).
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class DbCoreUIShared
  Public Shared Sub ShowSharedMediaBrowser(database As MyriadDatabase, stationId As Integer, filter As Object, owner As Window, mediaId As Integer, contentType As MyriadCore6.MediaContentTypesEnum)
    If database?.DatabaseFolder Is Nothing Then Return
    Dim items = database.Media.ReadItemsChangedSince(Date.MinValue).Where(Function(m) Not m.IsDeleted).ToList
    Dim list As New ListBox With {.ItemsSource = items.Select(Function(m) $"{m.MediaId}: {m.Title}").ToList, .SelectedIndex = items.FindIndex(Function(m) m.MediaId = mediaId)}
    If list.SelectedItem IsNot Nothing Then list.ScrollIntoView(list.SelectedItem)
    Dim browser As New Window With {.Title = "Media Browser", .Owner = owner, .Width = 400, .Height = 500, .Content = list, .WindowStartupLocation = WindowStartupLocation.CenterOwner}
    browser.Show()
  End Sub
End Class
