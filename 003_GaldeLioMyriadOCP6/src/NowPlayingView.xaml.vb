' Provides a WPF editor where an operator prepares now-playing data for an OCP station (the
' current item, the next item and show information, one per tab) and pushes the selected tab's
' data to the station. Setting ActiveStation loads editor copies of the station's show info and
' its current and next log items. The commands and drag-drop handlers then refill those editor
' items from the database, from the station or from dropped media. The Loaded handler resolves
' _StationAttributesId once, and every later fill uses it. The send button writes the selected tab
' back to the station, records a telemetry event and raises SendUpdate.
Imports System.ComponentModel
Imports System.Windows

Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.NowPlaying
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadMediaEngineCore6.UI
Imports GaldeLio.MyriadOCP6.Formats
Imports GongSolutions.Wpf.DragDrop
Imports HelperWpf
Imports Newtonsoft.Json
Imports Prism.Commands
Imports Telerik.Windows.Controls

''' <summary>
''' Base interaction logic for NowPlayingView.xaml
'''   - CurrentTimes
'''   - Specify Media
'''   - Show Information
''' </summary>
Partial Public Class NowPlayingView
  Implements INotifyPropertyChanged
  Implements IDropTarget

#Region "Declarations"

#Region "Constants"

  ''' <summary>
  ''' Tab positions compared with NowPlayingItemTabControl.SelectedIndex in FillWithCurrentItem and
  ''' the send handler, so they must follow the order of the tabs in the control; they are also
  ''' passed into each editor item.
  ''' </summary>
  Private Const TAB_NOW As Integer = 0
  Private Const TAB_NEXT As Integer = 1
  Private Const TAB_SHOW As Integer = 2

#End Region

  ''' <summary>
  ''' Assigned only in the Loaded handler, and stays 0 when the database or station is missing at
  ''' that moment; every media read and log fill below passes it on.
  ''' </summary>
  Private _StationAttributesId As Integer

#Region "Telemetry"

  ''' <summary>
  ''' Used only by the send handler, to record one event per send.
  ''' </summary>
  Private _MetricsWatcher As Metrics.ViewWatcher = New Metrics.ViewWatcher(Me)

#End Region

#Region "Events"

  ''' <summary>
  ''' Raised after every send click that has a station, even when the selected tab matched no case
  ''' and nothing was sent.
  ''' </summary>
  Public Event SendUpdate(sender As Object, e As EventArgs)

#End Region

  Private _ActiveStation As OCP.OCPStation

  ''' <summary>
  ''' Placeholder items with an empty media item, so bindings have something to show before
  ''' ActiveStation is set; the ActiveStation setter replaces them.
  ''' </summary>
  Private _NowPlayingItem As New ManualUpdate.NowPlayingEditorItem(TAB_NOW, New OcpLogItem() With {.MediaItem = New OcpMediaItem()})
  Private _NextToPlayItem As New ManualUpdate.NowPlayingEditorItem(TAB_NEXT, New OcpLogItem() With {.MediaItem = New OcpMediaItem()})

  ''' <summary>
  ''' Each command receives the editor item as its parameter; the CanExecute functions below all
  ''' return True, so these buttons are never disabled by the command.
  ''' </summary>
  Private _BrowseForMediaItemCommand As New DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)(AddressOf BrowseForMediaItem)
  Private _FillWithMediaItemCommand As New DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)(AddressOf FillWithMediaItem, AddressOf CanFillWithMediaItem)
  Private _FillWithCurrentItemCommand As New DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)(AddressOf FillWithCurrentItem, AddressOf CanFillWithCurrentItem)
  Private _ClearItemCommand As New DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)(AddressOf ClearItem, AddressOf CanClearItem)

  Private _ShowInfo As New NowPlaying.ShowInformation

  ''' <summary>
  ''' Registered as a dependency property so the hosting markup can bind the database; the default
  ''' is Nothing.
  ''' </summary>
  Public Shared ReadOnly MyriadDatabaseProperty As DependencyProperty = DependencyProperty.Register("MyriadDatabase", GetType(MyriadDatabase), GetType(NowPlayingView), New PropertyMetadata(Nothing))

#End Region

#Region "Methods"

  Public Sub New()
    InitializeComponent()

  End Sub

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  Private Sub NotifyPropertyChanged(propName As String)

    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))

  End Sub

  ''' <summary>
  ''' Recreates an editor item only if it is Nothing; unlike the field initialisers, these log items
  ''' get no empty MediaItem.
  ''' </summary>
  Public Sub DoStartup()

    If (NowPlayingItem Is Nothing) Then
      NowPlayingItem = New ManualUpdate.NowPlayingEditorItem(TAB_NOW, New OcpLogItem())
    End If
    If (NextToPlayItem Is Nothing) Then
      NextToPlayItem = New ManualUpdate.NowPlayingEditorItem(TAB_NEXT, New OcpLogItem())
    End If

  End Sub

#End Region

#Region "Properties"

  Public Property ActiveStation As OCP.OCPStation
    Get
      Return _ActiveStation
    End Get
    Set(ByVal value As OCP.OCPStation)

      ' The block also runs when both the old and new station are Nothing. Assigning Nothing keeps
      ' the previous editor items and show info.
      If (_ActiveStation Is Nothing) OrElse
       (Not _ActiveStation.Equals(value)) Then

        _ActiveStation = value

        If (_ActiveStation IsNot Nothing) Then
          With _ActiveStation
            If (.ShowInfo IsNot Nothing) Then
              ' A serialise-then-deserialise round trip gives the Show tab its own ShowInformation
              ' object, so edits stay off the station's instance until sent.
              Me.ShowInfo = JsonConvert.DeserializeObject(Of ShowInformation)(JsonConvert.SerializeObject(_ActiveStation?.ShowInfo))
            Else
              Me.ShowInfo = New ShowInformation
            End If
            ' Current item for the Now tab; index 0 of the upcoming items for the Next tab.
            NowPlayingItem = New ManualUpdate.NowPlayingEditorItem(TAB_NOW, New OcpLogItem(.CurrentItem))
            NextToPlayItem = New ManualUpdate.NowPlayingEditorItem(TAB_NEXT, New OcpLogItem(.GetNextItem(0)))
          End With
        End If

        NotifyPropertyChanged("ActiveStation")

      End If

    End Set
  End Property

  Public Property NowPlayingItem As ManualUpdate.NowPlayingEditorItem
    Get
      Return _NowPlayingItem
    End Get
    Set(ByVal value As ManualUpdate.NowPlayingEditorItem)

      ' Raises the change notification only when the value differs by Equals, or when no item was
      ' set before.
      If (_NowPlayingItem Is Nothing) OrElse
       (Not _NowPlayingItem.Equals(value)) Then

        _NowPlayingItem = value

        NotifyPropertyChanged("NowPlayingItem")

      End If

    End Set
  End Property

  Public Property NextToPlayItem As ManualUpdate.NowPlayingEditorItem
    Get
      Return _NextToPlayItem
    End Get
    Set(ByVal value As ManualUpdate.NowPlayingEditorItem)

      If (_NextToPlayItem Is Nothing) OrElse
       (Not _NextToPlayItem.Equals(value)) Then

        _NextToPlayItem = value

        NotifyPropertyChanged("NextToPlayItem")

      End If

    End Set
  End Property

  Public ReadOnly Property BrowseForMediaItemCommand As DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)
    Get
      Return _BrowseForMediaItemCommand
    End Get
  End Property
  ''' <summary>
  ''' Changes only the item's MediaId; the other log fields keep their old values until
  ''' FillWithMediaItem reloads them from that id.
  ''' </summary>
  Private Sub BrowseForMediaItem(ByVal item As ManualUpdate.NowPlayingEditorItem)

    If (item Is Nothing) Then Return

    ' Uses the application-wide database rather than the bound MyriadDatabase property, opens the
    ' browser at the item's current MediaId and limits it to audio.
    Dim newMediaItem = DbCoreUIShared.BrowseForMediaItem(My.Application.MyriadDatabase,
                                                         ActiveStation.StationId,
                                                         Nothing,
                                                         Me,
                                                         item.LogItem.MediaId,
                                                         MediaContentTypesEnum.Audio)
    If (newMediaItem IsNot Nothing) Then
      item.LogItem.MediaId = newMediaItem.MediaId
    End If

  End Sub

  Public ReadOnly Property FillWithMediaItemCommand As DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)
    Get
      Return _FillWithMediaItemCommand
    End Get
  End Property
  Private Function CanFillWithMediaItem(ByVal item As ManualUpdate.NowPlayingEditorItem) As Boolean

    Return True

  End Function
  ''' <summary>
  ''' Reads the media record for the item's MediaId and builds a fresh log item from it. It attaches
  ''' an OcpMediaItem built from the record's current-field XML, then replaces item.LogItem as a
  ''' whole. If the record is not found, the item is left as it was.
  ''' </summary>
  Private Sub FillWithMediaItem(ByVal item As ManualUpdate.NowPlayingEditorItem)

    If (item Is Nothing) Then Return

    Dim mediaItem = My.Application.MyriadDatabase.Media.ReadItem(item.LogItem.MediaId, _StationAttributesId)
    If (mediaItem IsNot Nothing) Then

      Dim logItem As OcpLogItem = New OcpLogItem
      MyriadLog.FillLogItemFromMediaItem(logItem,
                                         mediaItem,
                                         mediaItem.ItemType,
                                         MyriadLog.FillLogItemChainTypeEnum.All,
                                         My.Application.MyriadDatabase,
                                         _ActiveStation.StationId,
                                         _StationAttributesId)
      If (logItem IsNot Nothing) Then
        Dim ocpMediaItem = New OcpMediaItem()
        ocpMediaItem.SetXml(mediaItem.Xml(FieldContentsTypeEnum.Current))
        logItem.MediaItem = ocpMediaItem
        item.LogItem = logItem
      End If

    End If

  End Sub

  Public ReadOnly Property FillWithCurrentItemCommand As DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)
    Get
      Return _FillWithCurrentItemCommand
    End Get
  End Property
  Private Function CanFillWithCurrentItem(ByVal item As ManualUpdate.NowPlayingEditorItem) As Boolean

    Return True

  End Function
  ''' <summary>
  ''' Chooses the source from the selected tab, not from which item was passed. For example, with
  ''' index 1 selected it uses GetNextItem(0). On the Show tab OcpInfo stays Nothing, so the warning
  ''' below is shown.
  ''' </summary>
  Private Sub FillWithCurrentItem(ByVal item As ManualUpdate.NowPlayingEditorItem)

    If (item Is Nothing) Then Return

    Dim OcpInfo As OcpLogItem = Nothing
    Select Case NowPlayingItemTabControl.SelectedIndex
      Case TAB_NOW
        OcpInfo = ActiveStation.CurrentItem
      Case TAB_NEXT
        OcpInfo = ActiveStation.GetNextItem(0)
    End Select

    If (OcpInfo Is Nothing) Then
      ' No Info For Item
      HelperWpf.TopMostMessageBox.Show(My.Resources.OCPResources.NowPlayingInfoNotFoundText,
                                       GeneralCode.GetApplicationTitle(),
                                       MessageBoxButton.OK,
                                       MessageBoxImage.Warning)
      DebugCode.ExitMethod2(DebugMode.Verbose, $"Could not get current station Info for {ActiveStation.StationId}")
      Return
    End If

    ' Builds a new log item from the station's media item and item type, replacing the editor's
    ' whole log item rather than merging into it.
    Dim logItem As New OcpLogItem()
    MyriadLog.FillLogItemFromMediaItem(logItem,
                                        OcpInfo.MediaItem,
                                        OcpInfo.ItemType,
                                        MyriadLog.FillLogItemChainTypeEnum.All,
                                        My.Application.MyriadDatabase,
                                        ActiveStation.StationId,
                                        _StationAttributesId)

    item.LogItem = logItem

  End Sub

  Public ReadOnly Property ClearItemCommand As DelegateCommand(Of ManualUpdate.NowPlayingEditorItem)
    Get
      Return _ClearItemCommand
    End Get
  End Property
  Private Function CanClearItem(ByVal item As ManualUpdate.NowPlayingEditorItem) As Boolean

    Return True

  End Function
  ''' <summary>
  ''' Resets the item to a log item filled from an empty media item, keeping only the old item type.
  ''' </summary>
  Private Sub ClearItem(ByVal item As ManualUpdate.NowPlayingEditorItem)

    If (item Is Nothing) Then Return

    Dim logItem As New OcpLogItem()
    MyriadLog.FillLogItemFromMediaItem(logItem,
                                        New OcpMediaItem,
                                        item.LogItem.ItemType,
                                        MyriadLog.FillLogItemChainTypeEnum.All,
                                        My.Application.MyriadDatabase,
                                        ActiveStation.StationId,
                                        _StationAttributesId)

    item.LogItem = logItem

  End Sub

  Public Property ShowInfo As ShowInformation
    Get
      Return _ShowInfo
    End Get
    Set(value As ShowInformation)
      ' Same change check as the other properties: notify only on a different value or when
      ' nothing was set before.
      If (_ShowInfo Is Nothing) OrElse
        (Not _ShowInfo.Equals(value)) Then

        _ShowInfo = value

        NotifyPropertyChanged("ShowInfo")

      End If
    End Set
  End Property

  ''' <summary>
  ''' Only drops on the Now and Up Next content controls are handled; other drops are marked
  ''' NotHandled and left to the default handling. Copy is shown only when the data resolves to a
  ''' media item.
  ''' </summary>
  Private Sub IDropTarget_DragOver(dropInfo As IDropInfo) Implements IDropTarget.DragOver

    ' Drags that carry no data are left to the default handling.
    If (dropInfo Is Nothing) OrElse
       (dropInfo.Data Is Nothing) Then
      dropInfo.NotHandled = True
      Return
    End If

    ' Only the Now and Next content controls accept drops.
    If dropInfo.VisualTarget IsNot NowPlayingContentControl AndAlso dropInfo.VisualTarget IsNot NextToPlayContentControl Then
      dropInfo.NotHandled = True
      Return
    End If

    ' Resolves the dragged object to a media item; anything that does not resolve shows no drop
    ' effect.
    Dim mediaItem = DbCoreUIShared.GetMediaItemFromObject(dropInfo.Data)
    If (mediaItem Is Nothing) Then
      dropInfo.Effects = DragDropEffects.None
      Return
    End If

    dropInfo.Effects = DragDropEffects.Copy

  End Sub
  ''' <summary>
  ''' Unlike DragOver, this does not check the target before resolving the media. It fills the
  ''' existing LogItem in place, so no NowPlayingItem or NextToPlayItem change notification is
  ''' raised.
  ''' </summary>
  Private Sub IDropTarget_Drop(dropInfo As IDropInfo) Implements IDropTarget.Drop

    If (dropInfo Is Nothing) OrElse
       (dropInfo.Data Is Nothing) Then
      dropInfo.NotHandled = True
      Return
    End If

    Dim mediaItem = DbCoreUIShared.GetMediaItemFromObject(dropInfo.Data)
    If (mediaItem Is Nothing) Then
      dropInfo.Effects = DragDropEffects.None
      Return
    End If

    Dim mediaId = mediaItem.MediaId

    ' Negative lengths are rejected and zero is accepted; for example, a TotalLength of -1 second
    ' ends the drop with no effect.
    If (mediaItem.TotalLength < TimeSpan.Zero) Then
      dropInfo.Effects = DragDropEffects.None
      Return
    End If

    dropInfo.Effects = DragDropEffects.Copy

    If dropInfo.VisualTarget Is NowPlayingContentControl Then

      ' Passes the result of DeepCopy instead of the dropped object itself.
      MyriadLog.FillLogItemFromMediaItem(NowPlayingItem.LogItem, mediaItem.DeepCopy, mediaItem.ItemType, MyriadLog.FillLogItemChainTypeEnum.All, My.Application.MyriadDatabase, ActiveStation.StationId, _StationAttributesId)
      Return

    ElseIf dropInfo.VisualTarget Is NextToPlayContentControl Then

      MyriadLog.FillLogItemFromMediaItem(NextToPlayItem.LogItem, mediaItem.DeepCopy, mediaItem.ItemType, MyriadLog.FillLogItemChainTypeEnum.All, My.Application.MyriadDatabase, ActiveStation.StationId, _StationAttributesId)
      Return

    End If

  End Sub

  ''' <summary>
  ''' Applies the element culture, then resolves the station attributes id once. Setting
  ''' ActiveStation after load does not recompute it.
  ''' </summary>
  Private Sub NowPlayingView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    HelperWpf.SetFrameworkElementCulture(Me)

    If (MyriadDatabase Is Nothing) OrElse
       (ActiveStation Is Nothing) Then
      _StationAttributesId = 0
    Else
      _StationAttributesId = MyriadDatabase.GetStationAttributesId(ActiveStation.StationId)
    End If

  End Sub

  ''' <summary>
  ''' Read only by the Loaded handler; the commands and drop handling use
  ''' My.Application.MyriadDatabase.
  ''' </summary>
  Public Property MyriadDatabase As MyriadDatabase
    Get
      Return CType(GetValue(MyriadDatabaseProperty), MyriadDatabase)
    End Get
    Set(value As MyriadDatabase)
      SetValue(MyriadDatabaseProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Async Sub so the Show tab can await the show-info send; the event and telemetry follow only
  ''' after that await completes.
  ''' </summary>
  Private Async Sub SendUpdateButton_Click(sender As Object, e As RoutedEventArgs) Handles SendUpdateButton.Click

    DebugCode.EnterMethod2(DebugMode.Verbose, "")

    If (Me.ActiveStation Is Nothing) Then
      DebugCode.ExitMethod2(DebugMode.Verbose, "No ActiveStation Info")
      Return
    End If
    Dim eventProperties As New Dictionary(Of String, String)
    ' Stays empty if the selected index matches no tab, and the event is still tracked with that
    ' empty value.
    eventProperties.Item("SendUpdateType") = ""

    Select Case Me.NowPlayingItemTabControl.SelectedIndex
      Case TAB_NOW
        ' An unset estimated start (at or below Date.MinValue) is stamped with the current UTC
        ' time. This also changes the editor's own log item, so a second send keeps that earlier
        ' time.
        If (Me.NowPlayingItem.LogItem.GetBaseEstimatedStartDateTimeUtc() <= Date.MinValue) Then
          Me.NowPlayingItem.LogItem.SetBaseEstimatedStartDateTimeUtc(Date.UtcNow)
        End If
        ' Sends a new OcpLogItem built from the editor's item, not the editor object itself.
        Me.ActiveStation.SetCurrentItem(New OcpLogItem(Me.NowPlayingItem.LogItem), True)
        eventProperties.Item("SendUpdateType") = "CurrentItem"
      Case TAB_NEXT
        Me.ActiveStation.SetNextItem(0, New OcpLogItem(Me.NextToPlayItem.LogItem), True)
        eventProperties.Item("SendUpdateType") = "NextItem"
      Case TAB_SHOW
        ' Manual send button with new ShowInformation
        Await Me.ActiveStation.SetShowInfoAsync(Me.ShowInfo)
        eventProperties.Item("SendUpdateType") = "Show"
    End Select

    ' One telemetry event per click, tagged with which part was sent.
    _MetricsWatcher.TrackEvent("NowPlaying.SendUpdate", eventProperties, Nothing)

    ' raise our event
    RaiseEvent SendUpdate(Me, EventArgs.Empty)

    DebugCode.ExitMethod2(DebugMode.Verbose, "")

  End Sub

#End Region

End Class
