' Lets the user choose a range of media IDs and asks a BulkPreviewCreator to create preview files
' for it, then reports how many were created and how many were already up to date. Start validates
' the range, clears any earlier stop request, sets IsConverting and awaits the creator on a
' thread-pool task. Stop only sets the creator's StopRequested flag. IsConverting drives the
' computed CanStart and CanStop properties, and it also blocks closing the window while a run is
' in progress.
Imports System.ComponentModel
Imports System.Windows
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6
Imports GaldeLio.MyriadDatabaseCore6
Imports System.Windows.Markup
Imports System.Threading
Imports GaldeLio.MyriadDatabaseCore6.Media.Previews
Imports GaldeLio.MyriadCore6
Public Class PreSeedAudioWindow
    Implements INotifyPropertyChanged

#Region "Notification"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CanStart and CanStop have no setters, so callers raise their change notifications through
    ''' this method by hand.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

#End Region

#Region "Properties"

    Public Property MyriadDatabase As MyriadDatabase

    ''' <summary>
    ''' One creator lives for the window's lifetime, so its StopRequested flag carries over from one
    ''' run to the next until Start clears it.
    ''' </summary>
    Private ReadOnly _BulkCreator As New BulkPreviewCreator

    Public ReadOnly Property BulkCreator As BulkPreviewCreator
        Get
            Return _BulkCreator
        End Get
    End Property

#End Region

#Region "Event Handlers"

    Private Sub BrowseMediaEndButton_Click(sender As Object, e As RoutedEventArgs) Handles BrowseMediaEndButton.Click

        If MyriadDatabase IsNot Nothing Then

            ' Opens the picker on the current end ID, or 0 when the box is empty, limited to Show
            ' content. A result of 0 or less counts as no choice and leaves the box unchanged.
            Dim nID = UI.DbCoreUIShared.BrowseForMediaId(MyriadDatabase, -1, MyriadDatabase.CurrentUser, Me, CInt(EndIdTextBox.Value.GetValueOrDefault),
                                                         MediaContentTypesEnum.Show)
            If nID > 0 Then
                EndIdTextBox.Value = nID
            End If

        End If

    End Sub

    Private Sub BrowseMediaStartButton_Click(sender As Object, e As RoutedEventArgs) Handles BrowseMediaStartButton.Click

        If MyriadDatabase IsNot Nothing Then

            ' Mirrors the end browser, but passes 0 instead of -1 as the second argument.
            Dim nID = UI.DbCoreUIShared.BrowseForMediaId(MyriadDatabase, 0, MyriadDatabase.CurrentUser, Me, CInt(StartIdTextBox.Value.GetValueOrDefault),
                                                         MediaContentTypesEnum.Show)
            If nID > 0 Then
                StartIdTextBox.Value = nID
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the checks in order, shows only the first failing warning and returns False. For
    ''' example, with MaxMediaId 100, a range of 5 to 150 fails the maximum check before the order
    ''' check is reached, and a range of 5 to 3 fails only the last check.
    ''' </summary>
    Private Function Validate() As Boolean

        If MyriadDatabase Is Nothing Then
            MessageBox.Show(Me, MyriadDatabaseCore6.My.Resources.DatabaseResources.ThereIsNoMyriadDatabaseOpenWarningText, GetApplicationTitle(),
                            MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        If StartIdTextBox.Value.GetValueOrDefault <= 0 Then
            MessageBox.Show(Me, MyriadDatabaseCore6.My.Resources.DatabaseResources.YouHaveNotEnteredAStartMediaIdWarningText, GetApplicationTitle(),
                            MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        If EndIdTextBox.Value.GetValueOrDefault <= 0 Then
            MessageBox.Show(Me, MyriadDatabaseCore6.My.Resources.DatabaseResources.TheEndMediaIdIsInvalidWarningText, GetApplicationTitle(),
                            MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        ' Earlier checks have already rejected a missing or non-positive value, so this nullable
        ' comparison always has values on both sides.
        If EndIdTextBox.Value > MyriadDatabase.MaxMediaId Then
            MessageBox.Show(Me, String.Format(MyriadDatabaseCore6.My.Resources.DatabaseResources.EndMediaIdHigherThanMaxForCurrentDatabaseWarningText, MyriadDatabase.MaxMediaId),
                            GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        If EndIdTextBox.Value < StartIdTextBox.Value Then
            MessageBox.Show(Me, MyriadDatabaseCore6.My.Resources.DatabaseResources.EndMediaIdLessThanStartMediaIdWarningText,
                            GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        Return True

    End Function

    Private Sub StopButton_Click(sender As Object, e As RoutedEventArgs) Handles StopButton.Click

        ' Only the flag changes here. IsConverting stays True until the awaited run in
        ' StartButton_Click returns, so CanStop turns False at once while CanStart stays False.
        BulkCreator.StopRequested = True

        NotifyPropertyChanged("CanStart")
        NotifyPropertyChanged("CanStop")

    End Sub

    Private Sub PreSeedAudioWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' WPF formats bound numbers and text with en-US unless Language is set, so this line
        ' applies the thread's culture to the window.
        Language = XmlLanguage.GetLanguage(Thread.CurrentThread.CurrentCulture.Name)

        ' Defaults to the whole range, from 1 to the database's highest media ID, so pressing
        ' Start without edits covers everything.
        StartIdTextBox.Value = 1
        If MyriadDatabase IsNot Nothing Then
            EndIdTextBox.Value = MyriadDatabase.MaxMediaId
        End If

        ' WindowTitle is read once here, so changing MyriadDatabase after Loaded does not update
        ' the caption.
        Title = WindowTitle

    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    Private Sub PreSeedAudioWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        If IsConverting Then
            ' Cancelling the close keeps the window open until the run resets IsConverting.
            MessageBox.Show(Me, String.Format(MyriadRemote6.Core.My.Resources.RESStringResources.PreviewFileCreationInProgressNoCloseWindowText, Environment.NewLine), GetApplicationTitle(),
                            MessageBoxButton.OK, MessageBoxImage.Warning)
            e.Cancel = True
        End If

    End Sub

#End Region

#Region "Public Methods"

    Public ReadOnly Property WindowTitle As String
        Get
            Dim strTitle As String = MyriadRemote6.Core.My.Resources.RESStringResources.PreSeedAudioCacheTitleText

            If MyriadDatabase IsNot Nothing Then
                strTitle &= $" - {MyriadDatabase.DatabaseName}"
            End If

            Return strTitle
        End Get
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _BulkCreator.CurrentProgress = New ProgressItem
        ' Both progress items are attached once here, before the window can start any run.
        _BulkCreator.OverallProgress = New ProgressItem

    End Sub

    Private _IsConverting As Boolean

    Public Property IsConverting As Boolean
        Get
            Return _IsConverting
        End Get
        Set
            ' The equality guard stops notifications from firing when the same value is assigned
            ' again.
            If Not _IsConverting.Equals(Value) Then
                _IsConverting = Value
                NotifyPropertyChanged("IsConverting")
                NotifyPropertyChanged("CanStop")
                NotifyPropertyChanged("CanStart")
            End If
        End Set
    End Property

    Public ReadOnly Property CanStop As Boolean
        Get
            ' During a run, this is True AndAlso Not False, which gives True. After Stop it
            ' becomes False, even though the run is still going.
            Return _IsConverting AndAlso Not BulkCreator.StopRequested
        End Get
    End Property

    Public ReadOnly Property CanStart As Boolean
        Get
            Return Not _IsConverting
        End Get
    End Property

#End Region

    Private Async Sub StartButton_Click(sender As Object, e As RoutedEventArgs) Handles StartButton.Click

        If Not Validate() Then
            Return
        End If

        ' The WaitCursor is also handed to the creator through the parameters. It is disposed only
        ' after the result message is closed.
        Using WC As New WaitCursor

            ' A stop asked for in an earlier run would end this one at once.
            BulkCreator.StopRequested = False
            ' IsConverting is set before the await, so Start stays disabled and the window cannot
            ' close for the whole run.
            IsConverting = True

            Dim createParams As New BulkPreviewCreator.CreatePreviewFilesParams With
                {
                    .StartID = CInt(StartIdTextBox.Value),
                    .EndID = CInt(EndIdTextBox.Value),
                    .WC = WC
                }

            ' The work runs on the thread pool to keep the window responsive. The await then
            ' resumes on the UI thread, which is why the message box and the IsConverting reset
            ' below can touch the window directly.
            Dim createResult = Await Task.Run(Async Function() Await BulkCreator.CreatePreviewFilesAsync(MyriadDatabase, createParams))

            Dim strResultText As String

            ' With 1 created and 0 up to date, the message shows only the singular text. With 3
            ' created and 2 up to date, it shows the count text, a blank line and then the plural
            ' up-to-date text. A count of 0 up to date adds nothing.
            If createResult.Result.FilesCreated = 1 Then
                strResultText = MyriadRemote6.Core.My.Resources.RESStringResources.OnePreviewWasCreatedText
            Else
                strResultText = String.Format(MyriadRemote6.Core.My.Resources.RESStringResources.PreviewsWereCreatedWithCountText, createResult.Result.FilesCreated)
            End If

            If createResult.Result.FilesUpToDate = 1 Then
                strResultText &= Environment.NewLine & Environment.NewLine & MyriadRemote6.Core.My.Resources.RESStringResources.OnePreviewFileAlreadyExistsAndIsUpToDateText
            ElseIf createResult.Result.FilesUpToDate > 1 Then
                strResultText &= Environment.NewLine & Environment.NewLine &
                                 String.Format(MyriadRemote6.Core.My.Resources.RESStringResources.PreviewFilesAlreadyExistAndAreUpToDateWithCountText, createResult.Result.FilesUpToDate)
            End If

            MessageBox.Show(Me, strResultText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)

            ' Resetting IsConverting re-enables Start and lets the window close again. Its setter
            ' raises the CanStart and CanStop notifications.
            IsConverting = False

        End Using

    End Sub


End Class
