Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports GaldeLio.MyriadCore6.NowPlaying
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadOCP6.Formats
Imports GaldeLio.MyriadOCP6.Outputs
Imports GaldeLio.MyriadPlayoutCore6.Connections

Namespace OCP

    ''' <summary>
    ''' One station's now-playing state and outputs. Setting the current item adds it to the
    ''' history and sends it to every output while the station is enabled; the station settings
    ''' switch on periodic re-sends per class of output, sends on start time, presenter and show
    ''' title changes, chevron stripping and the travel flag.
    ''' </summary>
    Public Class OCPStation
        Implements INotifyPropertyChanged, IDisposable

        ''' <summary>
        ''' Cap on the history in Items. AddToHistory drops the oldest entries beyond it, so after
        ''' each add no more than 200 remain.
        ''' </summary>
        Public Const MaxHistoryItems As Integer = 200

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        ''' <summary>Collections bound to windows are changed on the thread that built the station.</summary>
        Private ReadOnly _Context As SynchronizationContext = SynchronizationContext.Current
        ''' <summary>
        ''' Upcoming items by position, where index 0 is the next item; gaps hold Nothing.
        ''' GetNextItem and SetNextItem only touch it inside SyncLock _NextItems, because the feed
        ''' and timer threads can reach it as well as the UI.
        ''' </summary>
        Private ReadOnly _NextItems As New List(Of OcpLogItem)
        ''' <summary>
        ''' Last UTC time each output class was sent to by UpdateOutputsAsync; PeriodicTick measures
        ''' its periods from here. A class never sent to has no entry, so TryGetValue gives
        ''' Date.MinValue and the first tick sends at once.
        ''' </summary>
        Private ReadOnly _LastClassUpdate As New Dictionary(Of OcpOutputClassEnum, Date)
        Private _PeriodicTimer As Timer
        Private _TravelTimer As Timer
        Private _Feed As OcpPlayoutFeed

        ''' <summary>
        ''' The settings go straight into _Settings, so no PropertyChanged is raised while
        ''' constructing.
        ''' </summary>
        Public Sub New(stationId As Integer, settings As OCPStationSettings, isProMode As Boolean)
            Me.StationId = stationId
            _Settings = settings
            Me.IsProMode = isProMode
        End Sub

        Public ReadOnly Property StationId As Integer
        Public ReadOnly Property IsProMode As Boolean

        Private _Settings As OCPStationSettings
        Public Property Settings As OCPStationSettings
            Get
                Return _Settings
            End Get
            Set(value As OCPStationSettings)
                _Settings = value
                NotifyPropertyChanged(NameOf(Settings))
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return $"{StationId} - {Settings?.StationReference}"
        End Function

        ''' <summary>
        ''' Runs the action synchronously either way: inline when there is no captured context or we
        ''' are already on it, otherwise through Send, which blocks until that thread has run it.
        ''' </summary>
        Private Sub OnContext(action As Action)
            If _Context Is Nothing OrElse SynchronizationContext.Current Is _Context Then
                action()
            Else
                _Context.Send(Sub(s) action(), Nothing)
            End If
        End Sub

#Region "Outputs"

        Public ReadOnly Property Outputs As New ObservableCollection(Of OcpOutputBase)

        Public Sub AddOutput(output As OcpOutputBase)
            ' Station is set before the output becomes visible in Outputs.
            output.Station = Me
            OnContext(Sub() Outputs.Add(output))
        End Sub

        Public Sub RemoveOutput(output As OcpOutputBase)
            ' The output leaves the bound list first; its connection is then closed on the calling
            ' thread.
            OnContext(Sub() Outputs.Remove(output))
            output.CloseConnection()
        End Sub

        ''' <summary>The number of outputs of each type.</summary>
        Public Function GetOutputsSummary() As Dictionary(Of OutputTypeEnum, Integer)
            ' Types with no outputs are absent from the result, not present with a count of 0.
            Return Outputs.GroupBy(Function(o) o.OutputType).ToDictionary(Function(g) g.Key, Function(g) g.Count)
        End Function

        Public Sub AssertCanAddOutput(output As OcpOutputBase)
            AssertCanAddOutput(output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference)
        End Sub

        ''' <summary>Throws when the station's licence does not allow one more output of the type.</summary>
        Public Sub AssertCanAddOutput(outputType As OutputTypeEnum, baseType As OutputTypeEnum, outputTypeReference As String)
            ' Counts the outputs as if the new one were already added: with two Encoder outputs
            ' the summary shows 3, and a type not yet present gets 0 + 1 = 1. IsOutputAllowed
            ' judges that prospective count.
            Dim summary = GetOutputsSummary()
            summary(outputType) = If(summary.ContainsKey(outputType), summary(outputType), 0) + 1
            If OcpShared.IsOutputAllowed(IsProMode, summary, outputType, baseType, outputTypeReference) <> OutputIsAllowedResultEnum.Allowed Then
                Throw New InvalidOperationException($"The station's licence does not allow another {outputType.EnumDescription} output{If(IsProMode, "", " in standard mode")}.")
            End If
        End Sub

#End Region

#Region "Now playing"

        Private _CurrentItem As OcpLogItem
        Public ReadOnly Property CurrentItem As OcpLogItem
            Get
                Return _CurrentItem
            End Get
        End Property

        Public ReadOnly Property CurrentItemStartTime As Date?
            Get
                Return StartOf(_CurrentItem)
            End Get
        End Property

        Public ReadOnly Property CurrentItemEndTime As Date?
            Get
                ' When there is no start time the null-propagating Add is skipped, so Duration is
                ' never read from a missing item.
                Return CurrentItemStartTime?.Add(_CurrentItem.Duration)
            End Get
        End Property

        Public ReadOnly Property NextItemStartTime As Date?
            Get
                Return StartOf(GetNextItem(0))
            End Get
        End Property

        Public ReadOnly Property NextItemEndTime As Date?
            Get
                Return NextItemStartTime?.Add(GetNextItem(0).Duration)
            End Get
        End Property

        Private Shared Function StartOf(item As OcpLogItem) As Date?
            ' A start of Date.MinValue means the start is unknown and is reported as Nothing, not
            ' as a local time.
            If item Is Nothing OrElse item.GetBaseEstimatedStartDateTimeUtc = Date.MinValue Then Return Nothing
            Return item.GetBaseEstimatedStartDateTimeUtc.ToLocalTime
        End Function

        Public Function GetNextItem(index As Integer) As OcpLogItem
            SyncLock _NextItems
                ' An index that is negative or beyond the list returns Nothing instead of
                ' throwing.
                Return If(index >= 0 AndAlso index < _NextItems.Count, _NextItems(index), Nothing)
            End SyncLock
        End Function

        Private _ShowInfo As ShowInformation
        Public ReadOnly Property ShowInfo As ShowInformation
            Get
                Return _ShowInfo
            End Get
        End Property

        Private _IsActivatingLogItem As Boolean
        Public Property IsActivatingLogItem As Boolean
            Get
                Return _IsActivatingLogItem
            End Get
            Private Set(value As Boolean)
                _IsActivatingLogItem = value
                NotifyPropertyChanged(NameOf(IsActivatingLogItem))
            End Set
        End Property

        ''' <summary>
        ''' Makes item the current item. A different item than the last one is added to the history
        ''' (and may raise the travel flag). With sendUpdate the outputs are updated, except when only
        ''' the start time of the same item changed and UpdateOnStartTimeChange is off.
        ''' </summary>
        Public Function SetCurrentItem(item As OcpLogItem, sendUpdate As Boolean) As Task
            ' Bindings are notified of the new item, and its start and end times, before any early
            ' return.
            Dim previous = _CurrentItem
            _CurrentItem = item
            NotifyPropertyChanged(NameOf(CurrentItem))
            NotifyPropertyChanged(NameOf(CurrentItemStartTime))
            NotifyPropertyChanged(NameOf(CurrentItemEndTime))
            ' Nothing clears the current item without adding history or sending anything.
            If item Is Nothing Then Return Task.CompletedTask
            Dim sameItem = item.IsSameItem(previous)
            If Not sameItem Then
                AddToHistory(item)
                ' The prefix test ignores case, and an empty prefix never raises the flag. A
                ' repeat of the same item does not re-raise it.
                If Settings.TurnOnTravelFlag AndAlso Not String.IsNullOrEmpty(Settings.TravelFlagPrefix) AndAlso
                    item.Title.StartsWith(Settings.TravelFlagPrefix, StringComparison.OrdinalIgnoreCase) Then
                    ActivateTravelFlag()
                End If
            End If
            If Not sendUpdate Then Return Task.CompletedTask
            ' The same item with a moved start time sends only when UpdateOnStartTimeChange is on.
            ' The same item with an unchanged start time still sends.
            If sameItem AndAlso previous.GetBaseEstimatedStartDateTimeUtc <> item.GetBaseEstimatedStartDateTimeUtc AndAlso Not Settings.UpdateOnStartTimeChange Then Return Task.CompletedTask
            Return UpdateOutputsAsync()
        End Function

        Public Function SetNextItem(index As Integer, item As OcpLogItem, sendUpdate As Boolean) As Task
            SyncLock _NextItems
                ' Pads with Nothing until index is valid. With a count of 1 and index 3, three
                ' slots are added and slot 3 then gets the item.
                While _NextItems.Count <= index
                    _NextItems.Add(Nothing)
                End While
                _NextItems(index) = item
            End SyncLock
            ' Notifications are raised after the lock is released.
            NotifyPropertyChanged(NameOf(NextItemStartTime))
            NotifyPropertyChanged(NameOf(NextItemEndTime))
            Return If(sendUpdate, UpdateOutputsAsync(), Task.CompletedTask)
        End Function

        ''' <summary>Sets the show; the outputs are updated when its presenter or title changed and the settings ask for it.</summary>
        Public Async Function SetShowInfoAsync(show As ShowInformation) As Task
            Dim previous = _ShowInfo
            _ShowInfo = show
            NotifyPropertyChanged(NameOf(ShowInfo))
            ' Nothing and an empty string count as equal, so going from no show to a show with an
            ' empty presenter is not a change.
            Dim presenterChanged = If(previous?.Presenter, "") <> If(show?.Presenter, "")
            Dim titleChanged = If(previous?.Title, "") <> If(show?.Title, "")
            If (presenterChanged AndAlso Settings.UpdateOnPresenterChange) OrElse (titleChanged AndAlso Settings.UpdateOnShowTitleChange) Then
                Await UpdateOutputsAsync()
            End If
        End Function

        ''' <summary>Sends the now-playing text to every output (of one class only, when given) while the station is enabled.</summary>
        Public Async Function UpdateOutputsAsync(Optional periodicClass As OcpOutputClassEnum? = Nothing) As Task
            ' When disabled, nothing is sent and the periodic timestamps stay as they were.
            If Not Settings.IsEnabled Then Return
            Dim targets As List(Of OcpOutputBase) = Nothing
            ' The targets are copied on the owning thread, so sends iterate a snapshot while
            ' Outputs may change.
            OnContext(Sub() targets = Outputs.Where(Function(o) periodicClass Is Nothing OrElse o.OutputClass = periodicClass.Value).ToList)
            ' Timestamps are recorded before sending, for each class that has targets, whether or
            ' not the sends succeed.
            For Each c In targets.Select(Function(o) o.OutputClass).Distinct
                _LastClassUpdate(c) = Date.UtcNow
            Next
            IsActivatingLogItem = True
            Try
                ' The Boolean tells each output whether this is a periodic re-send. All sends run
                ' together, and the call finishes when the last one completes.
                Await Task.WhenAll(targets.Select(Function(o) o.SendUpdateAsync(periodicClass IsNot Nothing)))
            Finally
                IsActivatingLogItem = False
            End Try
        End Function

        ''' <summary>
        ''' Called by a thread-pool timer once a second. It re-sends the current item to each class
        ''' whose period has passed.
        ''' </summary>
        Private Sub PeriodicTick(state As Object)
            If _CurrentItem Is Nothing Then Return
            Dim s = Settings
            For Each entry In {(OcpOutputClassEnum.File, s.UpdateFileOutputs, s.UpdateFileOutputsPeriod),
                               (OcpOutputClassEnum.Dab, s.UpdateDabOutputs, s.UpdateDabOutputsPeriod),
                               (OcpOutputClassEnum.Encoder, s.UpdateEncoderOutputs, s.UpdateEncoderOutputsPeriod),
                               (OcpOutputClassEnum.Http, s.UpdateHttpOutputs, s.UpdateHttpOutputsPeriod),
                               (OcpOutputClassEnum.Serial, s.UpdateSerialOutputs, s.UpdateSerialOutputsPeriod)}
                Dim last As Date
                _LastClassUpdate.TryGetValue(entry.Item1, last)
                ' With a period of 30 s and a last send at 12:00:00 UTC, the tick at 12:00:31
                ' sends because 31 >= 30. A switch that is off or a period of 0 disables re-sends
                ' for that class.
                If entry.Item2 AndAlso entry.Item3 > 0 AndAlso (Date.UtcNow - last).TotalSeconds >= entry.Item3 Then
                    ' The task is not awaited, so the tick does not wait for slow outputs.
                    Dim sending = UpdateOutputsAsync(entry.Item1)
                End If
            Next
        End Sub

#End Region

#Region "History"

        Public ReadOnly Property Items As New ObservableCollection(Of RecentOcpItem)

        Private Sub AddToHistory(item As OcpLogItem)
            ' Example: at 200 items, an add makes 201 and index 0, the oldest, is removed.
            OnContext(Sub()
                          Items.Add(New RecentOcpItem(item))
                          While Items.Count > MaxHistoryItems
                              Items.RemoveAt(0)
                          End While
                      End Sub)
            NotifyPropertyChanged(NameOf(Items))
        End Sub

#End Region

#Region "Travel flag"

        Private _TravelFlagIsActive As Boolean
        Public ReadOnly Property TravelFlagIsActive As Boolean
            Get
                Return _TravelFlagIsActive
            End Get
        End Property

        Private Sub ActivateTravelFlag()
            _TravelTimer?.Dispose()
            ' A one-shot timer, restarted on each matching item, so the flag clears
            ' TravelFlagTimeout seconds after the last one. A timeout below 1 counts as 1 second.
            _TravelTimer = New Timer(Sub(s) TravelClearFlag(), Nothing, Math.Max(1, Settings.TravelFlagTimeout) * 1000, Timeout.Infinite)
            ' Already on: only the timeout is extended, and nothing is re-sent.
            If _TravelFlagIsActive Then Return
            _TravelFlagIsActive = True
            NotifyPropertyChanged(NameOf(TravelFlagIsActive))
            Logging?.Write("Travel flag on")
            SendTravel(True)
        End Sub

        ''' <summary>Clears an active travel flag and sends each IP/serial output's deactivate format.</summary>
        Public Sub TravelClearFlag()
            ' Called by the timer or from outside. The timer is released even when the flag is not
            ' active.
            _TravelTimer?.Dispose()
            _TravelTimer = Nothing
            If Not _TravelFlagIsActive Then Return
            _TravelFlagIsActive = False
            NotifyPropertyChanged(NameOf(TravelFlagIsActive))
            Logging?.Write("Travel flag off")
            SendTravel(False)
        End Sub

        Private Sub SendTravel(activate As Boolean)
            ' A disabled station still changes the flag state but sends nothing.
            If Not Settings.IsEnabled Then Return
            ' Only IpSerialOutput outputs take part. The list is a snapshot, and sends are started
            ' without awaiting them.
            For Each output In Outputs.OfType(Of IpSerialOutput).ToList
                Dim sending = output.SendTravelAsync(activate)
            Next
        End Sub

#End Region

#Region "Logging, social media"

        Public Property Logging As OcpStationLog

        Public Sub SetupLoggingViewModel()
            Logging = New OcpStationLog(Me)
        End Sub

        ''' <summary>
        ''' Hands the post to each network the keywords name ("twit", "face", "blue", "app") through
        ''' the database library; keywords naming no network send nothing.
        ''' </summary>
        Public Async Function DoSocialPostAsync(keywords As String, message As String, silentMode As Boolean) As Task
            For Each network In {("twit", Global.GaldeLio.MyriadDatabaseCore6.SocialMedia.SocialNetworkEnum.Twitter), ("face", Global.GaldeLio.MyriadDatabaseCore6.SocialMedia.SocialNetworkEnum.Facebook),
                                 ("blue", Global.GaldeLio.MyriadDatabaseCore6.SocialMedia.SocialNetworkEnum.Bluesky), ("app", Global.GaldeLio.MyriadDatabaseCore6.SocialMedia.SocialNetworkEnum.InAppNotification)}
                ' A plain case-sensitive substring test: "twitter facebook" matches "twit" and
                ' "face". Nothing for keywords posts nowhere. Posts go out one after another in
                ' the fixed order twit, face, blue, app.
                If Not If(keywords, "").Contains(network.Item1) Then Continue For
                Await My.Application.MyriadDatabase.PostToSocialNetworkAsync(network.Item2, StationId, message)
                Logging?.Write($"Social post ({network.Item2}): {message}")
            Next
        End Function

#End Region

#Region "Start, stop"

        ''' <summary>Starts the periodic updates and, when a port is given, the playout feed on it.</summary>
        Public Sub Start(feedPort As Integer)
            ' Logging is created here only when no caller set it up earlier.
            If Logging Is Nothing Then SetupLoggingViewModel()
            ' A port of 0 or less means no feed, and FeedPort then reports 0.
            If feedPort > 0 Then _Feed = New OcpPlayoutFeed(feedPort, AddressOf ReceiveItemXml)
            ' First tick after one second, then every second until Stop.
            _PeriodicTimer = New Timer(AddressOf PeriodicTick, Nothing, 1000, 1000)
        End Sub

        ''' <summary>An item's XML from the playout becomes the current item.</summary>
        Public Sub ReceiveItemXml(xml As String)
            Try
                Dim media As New OcpMediaItem
                media.SetXml(xml)
                ' The update task is not awaited. The Catch only sees errors from parsing the XML
                ' and from the synchronous part of SetCurrentItem.
                Dim sending = SetCurrentItem(OcpLogItem.FromMediaItem(media), True)
            Catch ex As Exception
                DebugCode.ReportError("Reading an item from the playout", ex, True)
            End Try
        End Sub

        Public ReadOnly Property FeedPort As Integer
            Get
                Return If(_Feed?.Port, 0)
            End Get
        End Property

        ''' <summary>
        ''' Stop also serves as Dispose. Outputs stay in the collection with their connections
        ''' closed, and the history and current item are kept.
        ''' </summary>
        Public Sub [Stop]() Implements IDisposable.Dispose
            _PeriodicTimer?.Dispose()
            _PeriodicTimer = Nothing
            _TravelTimer?.Dispose()
            _Feed?.Dispose()
            _Feed = Nothing
            For Each output In Outputs.ToList
                output.CloseConnection()
            Next
        End Sub

#End Region

    End Class

End Namespace
