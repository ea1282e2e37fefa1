' A settings dialog for the playout backup, covering the source database, notification channels
' and notification subscriptions. The constructor stores the shared settings, backup settings and
' database, then starts two unawaited async reads that fill the channel and subscription
' properties later. Each property setter raises PropertyChanged, so bindings refresh when that
' data arrives. Subscriptions are padded with any missing PlayoutBackup types and shown grouped
' through a CollectionViewSource. OK validates the database name and every recipient, writes
' channels and subscriptions, saves both profiles, and closes with a True result only when the
' backup profile save succeeds.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadSyncCore6
Imports Prism.Commands
Imports Telerik.Windows.Controls

Namespace MyriadPlayoutBackup6

''' <summary>
''' The window implements INotifyPropertyChanged itself, so its own properties can serve as binding
''' sources and raise change events when they are reassigned.
''' </summary>
Public Class PlayoutBackupAppSettingsWindow
    Implements INotifyPropertyChanged

#Region "Constructor"

    Public Sub New(sharedSettings As SharedSettings, backupSettings As PlayoutBackupSettings, myriadDatabase As MyriadDatabase)
        ' This call is required by the designer.
        InitializeComponent()

        ' These assignments must come before the two reads below, because both reads reach storage
        ' through _MyriadDatabase and would fail if it were still Nothing.
        Me.SharedSettings = sharedSettings
        Me.BackupSettings = backupSettings
        Me.MyriadDatabase = myriadDatabase

        ' Both are Async Subs that are not awaited, so the constructor returns and the window can
        ' appear before channels or subscriptions are loaded. The properties are filled in, with
        ' change notification, whenever each read finishes.
        ReadNotificationChannelsAsync()
        ReadNotificationSubscriptionsAsync()
    End Sub

#End Region

#Region "Notify Property Changed"

    ''' <summary>
    ''' Event Name: PropertyChanged
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Sub Name: NotifyPropertyChanged
    ''' </summary>
    ''' <param name="propName">PropName</param>
    ''' <remarks>
    ''' Handles notifying property changed subscribers
    ''' </remarks>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        ' Callers pass NameOf(...), which keeps the event's property name in step with renames.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
#End Region

#Region "Properties"

    Private _MyriadDatabase As MyriadDatabase

    Public Property MyriadDatabase As MyriadDatabase
        Get
            Return _MyriadDatabase
        End Get
        Set(value As MyriadDatabase)
            ' The event is raised when the field is still unset or when Equals reports a different
            ' object. Reassigning the same instance is therefore silent, and so are changes made
            ' inside it.
            If _MyriadDatabase Is Nothing OrElse _MyriadDatabase.Equals(value) = False Then
                _MyriadDatabase = value
                NotifyPropertyChanged(NameOf(MyriadDatabase))
            End If
        End Set
    End Property

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        ' Setting DialogResult on a window opened with ShowDialog closes it and makes ShowDialog
        ' return False.
        DialogResult = False
    End Sub

    Private _SharedSettings As SharedSettings

    Public Property SharedSettings As SharedSettings
        Get
            Return _SharedSettings
        End Get
        Set(value As SharedSettings)
            If _SharedSettings Is Nothing OrElse _SharedSettings.Equals(value) = False Then
                _SharedSettings = value
                NotifyPropertyChanged(NameOf(SharedSettings))
            End If
        End Set
    End Property

    Private _BackupSettings As PlayoutBackupSettings

    Public Property BackupSettings As PlayoutBackupSettings
        Get
            Return _BackupSettings
        End Get
        Set(value As PlayoutBackupSettings)
            If _BackupSettings Is Nothing OrElse _BackupSettings.Equals(value) = False Then
                _BackupSettings = value
                NotifyPropertyChanged(NameOf(BackupSettings))
            End If
        End Set
    End Property

    ''' <summary>
    ''' No CanExecute is supplied, so the command is always enabled.
    ''' </summary>
    Public ReadOnly Property SelectDatabaseCommand As DelegateCommand = New DelegateCommand(AddressOf ExecuteSelectDatabase)

    Private Sub ExecuteSelectDatabase()
        ' The picker opens with the current database preselected and allows editing.
        Dim selectDatabaseParams As New Common6.UI.SelectDatabaseParams With {
                    .SelectedDatabase = BackupSettings.MyriadDatabaseName,
                    .AllowEditing = True
                    }

        Dim myriadDatabaseName As String = Common6.UI.SelectDatabaseWindow.Show(Me,
                _SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString,
                Common6.DatabaseDescription.DatabaseTypeEnum.MyriadPlayout,
                "Select database",
                selectDatabaseParams)

        ' In VB, a Nothing string compares equal to "", so a picker that returns either value
        ' leaves the current name unchanged. Any other name is stored on BackupSettings right
        ' away, but it is saved only when OK is clicked.
        If myriadDatabaseName <> "" Then
            BackupSettings.MyriadDatabaseName = myriadDatabaseName
        End If

    End Sub

#Region "Notifications"

    ''' <summary>
    ''' These are the channels as read from storage. The whole list is written back by
    ''' WriteNotificationsAsync, so changes to its items are persisted on OK.
    ''' </summary>
    Private _NotificationChannels As List(Of ChannelBase)

    Public Property NotificationChannels As List(Of ChannelBase)
        Get
            Return _NotificationChannels
        End Get
        Set(value As List(Of ChannelBase))
            If _NotificationChannels Is Nothing OrElse _NotificationChannels.Equals(value) = False Then
                _NotificationChannels = value
                NotifyPropertyChanged(NameOf(NotificationChannels))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the first email channel found by ReadNotificationChannelsAsync, or a new EmailChannel
    ''' when none exists.
    ''' </summary>
    Private _EmailChannel As EmailChannel

    Public Property EmailChannel As EmailChannel
        Get
            Return _EmailChannel
        End Get
        Set(value As EmailChannel)
            If _EmailChannel Is Nothing OrElse _EmailChannel.Equals(value) = False Then
                _EmailChannel = value
                NotifyPropertyChanged(NameOf(EmailChannel))
            End If
        End Set
    End Property

    Public Property EditChannelSettingsCommand As DelegateCommand(Of ChannelBase) = New DelegateCommand(Of ChannelBase)(AddressOf EditChannelSettings)

    ''' <summary>
    ''' Email edits are made on a copy. The sender fields are copied, and the server settings are
    ''' round-tripped through XML into a fresh EmailChannelSettings. The copy is written back to the
    ''' channel only if the dialog returns True, so Cancel leaves the channel untouched.
    ''' </summary>
    Private Sub EditChannelSettings(channel As ChannelBase)
        Select Case channel.ChannelType
            Case ChannelTypeEnum.Email
                Dim emailChannel = CType(channel, EmailChannel)

                Dim emailChannelSettings As New EmailChannelSettings()
                With emailChannelSettings
                    .EmailSender.Address = emailChannel.Settings.EmailSender.Address
                    .EmailSender.DisplayName = emailChannel.Settings.EmailSender.DisplayName
                    .EmailServer.SetXml(emailChannel.Settings.EmailServer.GetXml)
                End With

                Dim emailSettingsWindow As New MyriadDatabaseCore6.UI.Notifications.EditEmailChannelSettingsWindow(emailChannelSettings) With {.Owner = Me}

                Dim result = emailSettingsWindow.ShowDialog()
                ' ShowDialog returns a nullable Boolean. VB treats Nothing as False here, so a
                ' dialog closed without a result counts as cancelled.
                If result Then
                    With emailChannelSettings

                        emailChannel.Settings.EmailSender.Address = .EmailSender.Address
                        emailChannel.Settings.EmailSender.DisplayName = .EmailSender.DisplayName
                        emailChannel.Settings.EmailServer.SetXml(.EmailServer.GetXml)
                    End With
                    ' IsEdited marks the channel as changed. Raising Summary lets anything bound
                    ' to the settings summary refresh, because its individual fields were set one
                    ' by one.
                    emailChannel.IsEdited = True
                    emailChannel.Settings.NotifyPropertyChanged(NameOf(EmailChannelSettings.Summary))
                End If
            Case ChannelTypeEnum.Pushover
                Dim pushoverChannel As PushoverChannel = CType(channel, PushoverChannel)

                Dim pushoverAppAPIKey As String = ""

                Dim promptText = Localisation.My.Resources.InternetResources.EnterPushoverAPIKeyPromptText
                ' The current API key is offered as the default text. A True return stores
                ' whatever was entered, even if it is blank.
                If GoodInputbox.Show(Parent, promptText, pushoverAppAPIKey, pushoverChannel.Settings.ApplicationAPIKey, "Information Request", Nothing) = True Then
                    pushoverChannel.Settings.ApplicationAPIKey = pushoverAppAPIKey
                    pushoverChannel.IsEdited = True
                    ' NameOf yields only "Summary", so this raises a change for the Summary
                    ' property of the pushover settings even though it is written with
                    ' EmailChannelSettings.
                    pushoverChannel.Settings.NotifyPropertyChanged(NameOf(EmailChannelSettings.Summary))
                End If

        End Select

    End Sub

    Public Property TestChannelCommand As DelegateCommand(Of ChannelBase) = New DelegateCommand(Of ChannelBase)(AddressOf TestChannel)

    ''' <summary>
    ''' The field starts as an empty list because the setter calls Equals on it without a Nothing
    ''' check.
    ''' </summary>
    Private _NotificationSubscriptions As List(Of Subscription) = New List(Of Subscription)

    Public Property NotificationSubscriptions As List(Of Subscription)
        Get
            ' The getter replaces Nothing with an empty list, so WriteNotificationsAsync can loop
            ' over it even when no subscriptions were loaded.
            If _NotificationSubscriptions Is Nothing Then _NotificationSubscriptions = New List(Of Subscription)
            Return _NotificationSubscriptions
        End Get
        Set(value As List(Of Subscription))
            If _NotificationSubscriptions.Equals(value) = False Then
                _NotificationSubscriptions = value

                ' this is used by the list view grouping method
                Dim collectionViewSource As New CollectionViewSource()
                ' Each new list gets a brand-new view source, grouped by each subscription's
                ' NotificationTypeGroupDescription property. Bindings pick up the new view through
                ' the NotificationsCollectionViewSource change event. Later changes inside the
                ' list are not regrouped.
                collectionViewSource.GroupDescriptions.Add(New PropertyGroupDescription("NotificationTypeGroupDescription"))
                collectionViewSource.Source = value

                NotificationsCollectionViewSource = collectionViewSource

                NotifyPropertyChanged(NameOf(NotificationSubscriptions))
            End If
        End Set
    End Property

    Private _NotificationsCollectionViewSource As CollectionViewSource

    Public Property NotificationsCollectionViewSource As CollectionViewSource
        Get
            Return _NotificationsCollectionViewSource
        End Get
        Set(value As CollectionViewSource)
            If _NotificationsCollectionViewSource Is Nothing OrElse _NotificationsCollectionViewSource.Equals(value) = False Then
                _NotificationsCollectionViewSource = value
                NotifyPropertyChanged(NameOf(NotificationsCollectionViewSource))
            End If
        End Set
    End Property

    ''' <summary>
    ''' CanExecute disables the command when no subscription is supplied.
    ''' </summary>
    Public ReadOnly Property EditNotificationReferenceCommand As DelegateCommand(Of Subscription) = New DelegateCommand(Of Subscription)(AddressOf ExecuteEditNotificationReference, AddressOf CanExecuteEditNotificationReference)

    Private Function CanExecuteEditNotificationReference(arg As Subscription) As Boolean
        Return arg IsNot Nothing
    End Function

    Private Sub ExecuteEditNotificationReference(arg As Subscription)
        ' The same guard is repeated here because Execute can be invoked without CanExecute being
        ' checked first.
        If arg Is Nothing Then Return

        Select Case arg.NotificationTypeGroup
            ' Only station-related groups open the station picker. Subscriptions in other groups
            ' are left as they are.
            Case NotificationTypeEnum.StationStop, NotificationTypeEnum.DataServiceStation, NotificationTypeEnum.NotificationForStation

                Dim params As New MultiSelectStationWindow.MultiSelectStationParams
                ' A blank reference means the subscription applies to any station.
                If String.IsNullOrWhiteSpace(arg.NotificationReference) Then
                    params.AnyStation = True
                Else
                    ' convert back to station ids
                    params.AnyStation = False
                    Dim stringValues() As String = arg.NotificationReference.Split(","c)

                    ' The reference is a comma-separated list of IDs. For example, "3, 7,,3"
                    ' splits into "3", " 7", "" and "3". The `> ""` test drops the empty piece,
                    ' Val skips the leading space to give 7, and Distinct leaves 3 and 7. A piece
                    ' that is not numeric becomes 0 through Val.
                    Dim stationIds As List(Of Integer) = stringValues.Where(Function(i) i > "").Select(Function(i) CInt(Val(i))).ToList

                    params.SelectedStationIds = stationIds.Distinct.ToList
                End If

                Dim result As List(Of Integer) = MultiSelectStationWindow.Show(Me, MyriadDatabase, Nothing, params)

                ' A Nothing result leaves the reference unchanged. An empty selection stores
                ' Nothing, which reads back as any station. Otherwise the IDs are joined, for
                ' example 3 and 7 become "3,7".
                If result IsNot Nothing Then
                    If result.Count = 0 Then
                        arg.NotificationReference = Nothing
                    Else
                        arg.NotificationReference = String.Join(",", result)
                    End If
                End If

        End Select
    End Sub

    Private Sub NotificationSubscriberHelpButton_Click(sender As Object, e As RoutedEventArgs) Handles NotificationSubscriberHelpButton.Click
        DbCoreShared.NotificationSubscriberHelp(Me)
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' SourceInitialized is raised once the window's native handle exists, which is when the
        ' background hook can be attached. It is attached only under the dark theme.
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

        ' A database name is required before anything is written. The window stays open.
        If String.IsNullOrWhiteSpace(BackupSettings.MyriadDatabaseName) Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.BackupResources.SelectAMyriadDatabaseToCreateBackupsFromText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End If

        ' If any recipient fails validation, nothing else is saved and the window stays open for
        ' correction.
        Dim isGood As Boolean = Await WriteNotificationsAsync()
        If isGood = False Then Return

        'all the other settings are written when they are changed
        SharedSettings.SaveProfile()
        ' The window closes only when the backup profile save reports success. The result of the
        ' shared profile save is not checked.
        Dim success As Boolean = Await BackupSettings.SaveProfileAsync(False, False)

        If success Then DialogResult = True

    End Sub

    ''' <summary>
    ''' Write the notifications back to the profile
    ''' </summary>
    Private Async Function WriteNotificationsAsync() As Task(Of Boolean)
        Await Task.CompletedTask

        ' Recipients are cleaned in place: blanks are removed and the rest are trimmed. This
        ' happens before validation, so the cleaned lists remain even if validation later stops
        ' the save.
        For Each notificationSubscription As Subscription In NotificationSubscriptions
            ' remove all empty entries
            notificationSubscription.Recipients.RemoveAll(Function(r) String.IsNullOrWhiteSpace(If(r, "").Trim))

            ' and trim the remainder
            notificationSubscription.Recipients = notificationSubscription.Recipients.Select(Function(r) r.Trim).ToList

            If notificationSubscription.Recipients.Count = 0 Then Continue For ' no need to check if there are no entries

            For Each recipient As String In notificationSubscription.Recipients
                ' Each recipient is classified by the position of "@". At index 0 it is rejected
                ' with the message about unsupported recipients. At index 1 or later it is checked
                ' as an email address. When there is no "@", at -1, it must carry the "pushover:"
                ' prefix.
                Dim index As Integer = recipient.IndexOf("@", StringComparison.CurrentCultureIgnoreCase)
                Select Case index
                    Case = 0
                        MessageBox.Show(Localisation.My.Resources.InternetResources.NotificationsTwitterRecipientsAreNoLongerSupportedText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                        ' The first invalid recipient ends validation for every subscription, and
                        ' nothing is written to storage.
                        Return False
                    Case >= 1
                        ' this is a minimum and maximum but we also need to ensure there is a . (so xxx@gmail.com is good but we don't want a@com)
                        If ModGeneral.IsInRange(recipient.IndexOf(".", index + 1, StringComparison.InvariantCultureIgnoreCase), 1, recipient.Length - 2) = False Then
                            MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.NotificationsInvalidEmailAddressesForValueText, EnumFunctions.EnumDescription(notificationSubscription.NotificationType)), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Return False
                        End If
                    Case Else
                        If recipient.StartsWith("pushover:", StringComparison.InvariantCultureIgnoreCase) = False Then
                            MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.NotificationsRecipientsMustBeValidPushoverAddressText, EnumFunctions.EnumDescription(notificationSubscription.NotificationType)), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Return False
                        End If

                End Select
            Next
        Next

        Dim storage As Storage = _MyriadDatabase.NotificationManager.Storage

        ' Channels and the PlayoutBackup subscriptions are written concurrently. The returned
        ' tasks are only awaited and their outcomes are not inspected, so True is returned once
        ' both complete.
        Await Task.WhenAll(storage.WriteChannelsAsync(_NotificationChannels, False, False),
                           storage.WriteSubscriptionsAsync(NotificationClassEnum.PlayoutBackup, NotificationSubscriptions.ToList, False))

        Return True

    End Function

    Private Async Sub ReadNotificationChannelsAsync()

        ' The assignment goes through the property setter, which raises NotificationChannels for
        ' bindings.
        NotificationChannels = Await _MyriadDatabase.NotificationManager.Storage.ReadChannelsAsync(Nothing, False)

        ' When no email channel exists, a new EmailChannel is created so the property is not left
        ' empty. It is not added to NotificationChannels, so it is not part of the write done on
        ' OK.
        Dim foundEmailChannel As EmailChannel = CType(NotificationChannels.Where(Function(c) c.ChannelType = ChannelTypeEnum.Email).FirstOrDefault, EmailChannel)
        If foundEmailChannel Is Nothing Then foundEmailChannel = New EmailChannel

        EmailChannel = foundEmailChannel

    End Sub

    ''' <summary>
    ''' Sends a single fixed test message through the given channel to one recipient entered by the
    ''' user. The result is reported as separate success and failure message boxes.
    ''' </summary>
    Private Async Sub TestChannel(channel As ChannelBase)
        Select Case channel.ChannelType
            Case ChannelTypeEnum.Email
                ' email address?
                Dim emailAddress As String = ""
                Dim result = GoodInputbox.Show(Parent, Localisation.My.Resources.InternetResources.EmailAddressToSendTestNotificationToPromptText, emailAddress, "", Localisation.My.Resources.InternetResources.SendTestNotificationText, Nothing)
                If result = False Then Return
                If String.IsNullOrWhiteSpace(emailAddress) Then
                    MessageBox.Show(Localisation.My.Resources.InternetResources.YouMustEnterARecipientToSentATestNotificationToText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                    Return
                End If

                Dim sendResult As ChannelBase.SendSimpleNotificationResult = Await channel.SendSimpleNotificationAsync(New MyriadDatabaseCore6.Notifications.NotificationParams With {.FallbackInformation = MyriadDatabaseCore6.My.Resources.DatabaseResources.ThisIsATestNotificationFromMyriadText}, New List(Of String) From {emailAddress})

                ' In the email branch, a Nothing result ends the test silently. The Pushover
                ' branch shows a warning instead.
                If sendResult Is Nothing Then Return

                With sendResult
                    ' Both the success and failure boxes can appear for one send. The third
                    ' message appears only when neither list has entries.
                    If .SuccessfullySent.Count > 0 Then MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.TestNotificationWasSentToText, String.Join(vbCrLf, .SuccessfullySent), vbCrLf), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                    If .FailedToSend.Count > 0 Then MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.TestNotificationFailedToSendText, String.Join(vbCrLf, .FailedToSend), vbCrLf), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                    If .SuccessfullySent.Count = 0 AndAlso .FailedToSend.Count = 0 Then
                        MessageBox.Show(Localisation.My.Resources.GeneralResources.ChannelDidNotSendAnyTestNotificationsText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End With
            Case ChannelTypeEnum.Pushover
                ' pushover user id
                Dim userId As String = ""
                Dim result = GoodInputbox.Show(Parent, Localisation.My.Resources.InternetResources.WhatIsThePushoverUserIDPromptText, userId, "", Localisation.My.Resources.InternetResources.SendTestNotificationText, Nothing)
                If result = False Then Return
                If String.IsNullOrWhiteSpace(userId) Then
                    MessageBox.Show(Localisation.My.Resources.InternetResources.YouMustEnterARecipientToSentATestNotificationToText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                    Return
                End If

                ' Pushover recipients carry the "pushover:" prefix, which is the same form the OK
                ' validation accepts for addresses without "@".
                userId = "pushover:" & userId

                Dim sendResult As ChannelBase.SendSimpleNotificationResult = Await channel.SendSimpleNotificationAsync(New MyriadDatabaseCore6.Notifications.NotificationParams With {.FallbackInformation = MyriadDatabaseCore6.My.Resources.DatabaseResources.ThisIsATestNotificationFromMyriadText}, New List(Of String) From {userId})

                If sendResult Is Nothing Then
                    MessageBox.Show(Localisation.My.Resources.GeneralResources.TestMessageWasNotSentText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                Else
                    With sendResult
                        If .SuccessfullySent.Count > 0 Then MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.TestNotificationWasSentToText, String.Join(vbCrLf, .SuccessfullySent), vbCrLf), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                        If .FailedToSend.Count > 0 Then MessageBox.Show(String.Format(Localisation.My.Resources.InternetResources.TestNotificationFailedToSendText, String.Join(vbCrLf, .FailedToSend), vbCrLf), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                    End With
                End If
        End Select
    End Sub

    Private Async Sub ReadNotificationSubscriptionsAsync()
        ' we need to invent any subscription that is missing

        Dim result = Await _MyriadDatabase.NotificationManager.Storage.ReadSubscriptionsAsync(Nothing, Nothing)

        ' With no result, or no subscription list, the property keeps its initial empty list. A
        ' failure message is shown only when one was supplied.
        If result Is Nothing Then Return

        If result.Result Is Nothing Then
            If result.FailOrExceptionMessage > "" Then
                MessageBox.Show(result.FailOrExceptionMessage, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            Return
        End If


        ' The stored list can contain subscriptions of any class. Those outside PlayoutBackup are
        ' removed afterwards, and the rest are sorted by ChannelReference and then
        ' NotificationType. The property setter then builds the grouped view. Only the
        ' PlayoutBackup class is written back on OK.
        Dim subscriptions As List(Of Subscription) = result.Result

        ' add all missing subscriptions
        For Each notificationType As NotificationTypeEnum In [Enum].GetValues(GetType(NotificationTypeEnum))
            If notificationType <> NotificationTypeEnum.None Then
                If Subscription.GetNotificationClassForType(notificationType) = NotificationClassEnum.PlayoutBackup Then
                    If CInt(notificationType) Mod 1000 <> 0 Then
                        If subscriptions.Any(Function(s) s.NotificationType = notificationType) = False Then
                            subscriptions.Add(New Subscription With {.NotificationType = notificationType})
                        End If
                    End If
                End If
            End If
        Next

        ' filter these notifications because we don't need to see them
        subscriptions.RemoveAll(Function(s) s.NotificationClass <> NotificationClassEnum.PlayoutBackup)

        ' we need them grouped and sorted by channel and then by type (otherwise we can't view them properly)
        NotificationSubscriptions = subscriptions.OrderBy(Function(s) s.ChannelReference).ThenBy(Function(s) s.NotificationType).ToList

    End Sub

#End Region


#End Region


End Class
End Namespace
