' Wraps an OcpLogItem so a bound editor can change its media item type and first three artist
' names while raising property change notifications. The LogItem property is the central state:
' the type command and the artist properties all read or write through it or its backing field.
' Replacing LogItem also announces the three artist names, because they are read from its Artists
' list. Each instance carries an ItemIndex, which keeps its position within a sequence of items.
Imports System.ComponentModel
Imports Prism.Commands
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadOCP6.Formats

Namespace ManualUpdate
''' <summary>
''' The system's equivalent of a LogItem
''' </summary>
Public Class NowPlayingEditorItem
  Implements INotifyPropertyChanged
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' Notify of property changes
  ''' </summary>
  ''' <param name="propName">Property that changed</param>
  Protected Friend Sub NotifyPropertyChanged(propName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
  End Sub
  Private _LogItem As New OcpLogItem
  ''' <summary>
  ''' The internal log item
  ''' </summary>
  ''' <returns></returns>
  Public Property LogItem As OcpLogItem
    Get
      ' Lazy creation means LogItem never returns Nothing, and the created item already has a
      ' media item.
      If _LogItem Is Nothing Then
        _LogItem = New OcpLogItem With {
            .MediaItem = New OcpMediaItem
        }
      End If
      Return _LogItem
    End Get
    Set(value As OcpLogItem)
      ' A null value still gets stored here, and the getter then builds a fresh item on its next
      ' read.
      If _LogItem Is Nothing OrElse Not _LogItem.Equals(value) Then
        ' A media item is filled in before storing, so code using LogItem.MediaItem can rely on it
        ' existing.
        If value IsNot Nothing AndAlso value.MediaItem Is Nothing Then
          value.MediaItem = New OcpMediaItem
        End If
        _LogItem = value
        NotifyPropertyChanged(NameOf(LogItem))
        ' The artist names come from the stored item, so they are re-announced along with it.
        NotifyPropertyChanged(NameOf(Artist1Name))
        NotifyPropertyChanged(NameOf(Artist2Name))
        NotifyPropertyChanged(NameOf(Artist3Name))
      End If
    End Set
  End Property
  Private _ItemIndex As Int32
  ''' <summary>
  ''' The index of the item, so I can re-add it in the correct order
  ''' </summary>
  ''' <returns></returns>
  Public Property ItemIndex As Int32
    Get
      Return _ItemIndex
    End Get
    Set(value As Int32)
      ' Setting the same index does nothing, so no redundant notification is raised.
      If Not _ItemIndex.Equals(value) Then
        _ItemIndex = value
        NotifyPropertyChanged(NameOf(ItemIndex))
      End If
    End Set
  End Property

  ''' <summary>
  ''' The nullable parameter lets a binding pass no value, and SelectItemType then ignores it.
  ''' </summary>
  Private _SelectItemTypeCommand As New DelegateCommand(Of MediaItemTypes?)(AddressOf SelectItemType, AddressOf CanSelectItemType)
  ''' <summary>
  ''' The command to select an item type
  ''' </summary>
  ''' <returns></returns>
  Public ReadOnly Property SelectItemTypeCommand As DelegateCommand(Of MediaItemTypes?)
    Get
      Return _SelectItemTypeCommand
    End Get
  End Property
  ''' <summary>
  ''' Can select a new media item type
  ''' </summary>
  ''' <param name="item">Type to select</param>
  ''' <returns></returns>
  Private Function CanSelectItemType(item As MediaItemTypes?) As Boolean
    Return True
  End Function
  ''' <summary>
  ''' Select a media item type
  ''' </summary>
  ''' <param name="item">Item to select</param>
  Private Sub SelectItemType(item As MediaItemTypes?)
    ' Reading LogItem below goes through its getter, which creates the item if needed.
    If item.HasValue Then
      If LogItem.MediaItem Is Nothing Then
        LogItem.MediaItem = New OcpMediaItem
      End If
      LogItem.MediaItem.ItemType = item.Value
      ' The media type is set first because the log item type is derived from the media item.
      LogItem.ItemType = MediaEngCoreShared.GetMyriadItemTypeFromMediaItem(LogItem.MediaItem)
    End If
  End Sub
#Region "Artist names"
  ''' <summary>
  ''' Artist 1
  ''' </summary>
  ''' <returns></returns>
  Public Property Artist1Name As String
    Get
      ' This reads the backing field, not LogItem, so a missing item gives "" instead of creating
      ' one.
      If _LogItem Is Nothing Then
        Return ""
      ElseIf _LogItem.Artists.Count < 1 Then
        Return ""
      Else
        Return _LogItem.Artists(0).ArtistName
      End If
    End Get
    Set(value As String)
      If _LogItem IsNot Nothing Then
        With _LogItem
          ' The list is padded with empty entries up to the slot index. For example, with no
          ' artists, setting Artist3Name first adds empty entries, then overwrites slot 2.
          While .Artists.Count < 1
            .AddArtist(0, "")
          End While
          ' The slot is replaced rather than edited, so the new name always overwrites whatever
          ' entry was there.
          .Artists(0) = New ArtistInfo(0, value)
        End With
        NotifyPropertyChanged(NameOf(Artist1Name))
      End If
    End Set
  End Property
  ''' <summary>
  ''' Artist 2
  ''' </summary>
  ''' <returns></returns>
  Public Property Artist2Name As String
    Get
      If _LogItem Is Nothing Then
        Return ""
      ElseIf _LogItem.Artists.Count < 2 Then
        Return ""
      Else
        Return _LogItem.Artists(1).ArtistName
      End If
    End Get
    Set(value As String)
      If _LogItem IsNot Nothing Then
        With _LogItem
          While .Artists.Count < 2
            .AddArtist(0, "")
          End While
          .Artists(1) = New ArtistInfo(0, value)
        End With
        NotifyPropertyChanged(NameOf(Artist2Name))
      End If
    End Set
  End Property
  ''' <summary>
  ''' Artist 3
  ''' </summary>
  ''' <returns></returns>
  Public Property Artist3Name As String
    Get
      If _LogItem Is Nothing Then
        Return ""
      ElseIf _LogItem.Artists.Count < 3 Then
        Return ""
      Else
        Return _LogItem.Artists(2).ArtistName
      End If
    End Get
    Set(value As String)
      If _LogItem IsNot Nothing Then
        With _LogItem
          While .Artists.Count < 3
            .AddArtist(0, "")
          End While
          .Artists(2) = New ArtistInfo(0, value)
        End With
        NotifyPropertyChanged(NameOf(Artist3Name))
      End If
    End Set
  End Property
#End Region
#Region "Constructor"
  ''' <summary>
  ''' Default constructor
  ''' </summary>
  Private Sub New()
  End Sub
  ''' <summary>
  ''' Both values go through their property setters, so a missing media item is filled in here too.
  ''' </summary>
  Public Sub New(itemIndex As Int32, logItem As OcpLogItem)
    Me.ItemIndex = itemIndex
    Me.LogItem = logItem
  End Sub
#End Region
End Class
End Namespace
