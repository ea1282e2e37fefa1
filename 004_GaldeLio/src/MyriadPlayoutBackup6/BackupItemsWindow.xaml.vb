' Dialog for editing one backup sync item, either a media ID range or a media type, held in the
' Model of a MediaSyncItemsViewModel. The caller sets MyriadDatabase and ViewModel; assigning
' ViewModel copies the model's item type into SyncItemType, and a later change of SyncItemType
' replaces the model with an empty one of the new kind. Because SyncItemType and the OK handler
' both read ViewModel.Model, ViewModel must be assigned before either is used. On OK the model is
' checked against the other items of the owning BackupSettingsWindow, and the dialog closes with
' True only when every check passes.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.My.Resources
Imports GaldeLio.MyriadSyncCore6
Imports GaldeLio.MyriadSyncCore6.Ui
Imports System.ComponentModel
Imports GaldeLio.Common6.UI
Imports System.Windows
Imports System.Windows.Markup
Imports GaldeLio.MyriadCore6.UI

Namespace MyriadPlayoutBackup6
Public Class BackupItemsWindow
    Inherits Window
    Implements INotifyPropertyChanged

#Region "Event Handlers"
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	''' <summary>
	''' Allows derived classes to propogate the fact that a particular property has changed
	''' </summary>
	''' <param name="propName">The property that has changed.</param>
	Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
	End Sub
#End Region


#Region "Properties"
	Private _MyriadDatabase As MyriadDatabase
	Public Property MyriadDatabase() As MyriadDatabase
		Get
			Return _MyriadDatabase
		End Get
		Set(ByVal value As MyriadDatabase)
			' The event is raised only when the value actually changes, or when nothing was stored
			' before.
			If (_MyriadDatabase Is Nothing OrElse _MyriadDatabase.Equals(value) = False) Then
				_MyriadDatabase = value
				Me.NotifyPropertyChanged("MyriadDatabase")
			End If
		End Set
	End Property

	Private _viewModel As MediaSyncItemsViewModel
	Public Property ViewModel As MediaSyncItemsViewModel
		Get
			Return _viewModel
		End Get
		Set(value As MediaSyncItemsViewModel)
			If _viewModel Is Nothing OrElse _viewModel.Equals(value) = False Then
				_viewModel = value
				Me.NotifyPropertyChanged("ViewModel")
				' The field is assigned before this line because the SyncItemType setter reads
				' ViewModel.Model. The types already match here, so the model is kept rather than
				' replaced.
				SyncItemType = _viewModel.Model.SyncItemType
			End If
		End Set
	End Property

	Private _SyncItemType As SyncItemTypesEnum = SyncItemTypesEnum.MediaType
	Public Property SyncItemType As SyncItemTypesEnum
		Get
			Return _SyncItemType
		End Get
		Set(value As SyncItemTypesEnum)
			' A model that already has the chosen type is kept, so its entered values survive.
			' Otherwise a blank model of the new kind replaces it, discarding any values already
			' entered.
			If _SyncItemType.Equals(value) = False Then
				_SyncItemType = value

				Select Case _SyncItemType
					Case SyncItemTypesEnum.MediaIdRange
						If ViewModel.Model.SyncItemType <> SyncItemTypesEnum.MediaIdRange Then
							ViewModel.Model = New MediaSyncGroupMediaRange
						End If
					Case SyncItemTypesEnum.MediaType
						If ViewModel.Model.SyncItemType <> SyncItemTypesEnum.MediaType Then
							ViewModel.Model = New MediaSyncGroupMediaType
						End If
				End Select

				Me.NotifyPropertyChanged("SyncItemType")
			End If
		End Set
	End Property


	Private _AvailableGroupTypes As IList
	Public Property AvailableGroupTypes() As IList
		Get
			Return _AvailableGroupTypes
		End Get
		Set(ByVal value As IList)
			If _AvailableGroupTypes Is Nothing OrElse _AvailableGroupTypes.Equals(value) = False Then
				_AvailableGroupTypes = value
				Me.NotifyPropertyChanged("AvailableGroupTypes")
			End If
		End Set
	End Property


#End Region

#Region "Calculated Properties"
	''' <summary>
	''' Without a database, a fixed upper limit of 99999999 is reported instead.
	''' </summary>
	Public ReadOnly Property MaxMediaId As Integer
		Get
			If Me.MyriadDatabase IsNot Nothing Then
				Return MyriadDatabase.MaxMediaId
			Else
				Return 99999999
			End If
		End Get
	End Property
#End Region

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Only the media ID range type is offered in this list, although SyncItemType can also
		' hold MediaType.
		Me.AvailableGroupTypes = New List(Of EnumerationExtension.EnumerationMember)(
								 {
									New EnumerationExtension.EnumerationMember(SyncItemTypesEnum.MediaIdRange)
								 })

		' Add any initialization after the InitializeComponent() call.
	End Sub

	''' <summary>
	''' Each failed check shows a warning and leaves the dialog open. Only reaching the end sets
	''' DialogResult to True.
	''' </summary>
	Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
		Select Case SyncItemType
			Case SyncItemTypesEnum.MediaIdRange
				With DirectCast(ViewModel.Model, MediaSyncGroupMediaRange)
					'Once validated, add
					If .MediaStartID > .MediaEndID Then
						' For example, a start of 500 with an end of 100 is refused. Equal start
						' and end values pass this check.
						MessageBox.Show(DatabaseResources.MediaStartIdGreaterThanMediaEndIdText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
						Exit Sub
					End If

					'Check for possible dependant items
					Dim owningWindow = TryCast(Owner, BackupSettingsWindow)
					Dim syncGroups As List(Of MediaSyncGroupMediaRange) = Nothing
					If owningWindow.SyncItems IsNot Nothing Then
						' Only sibling items of the same kind are compared, each cast to its range
						' model.
						syncGroups = owningWindow.SyncItems.Where(Function(m) m.Model.SyncItemType = SyncItemTypesEnum.MediaIdRange).Select(Of MediaSyncGroupMediaRange)(Function(m) TryCast(m.Model, MediaSyncGroupMediaRange)).ToList()
					End If

					If syncGroups IsNot Nothing Then
						' An existing range clashes when either end of this range falls inside it,
						' or when this range encloses it. For example, with 100 to 200 saved, 150
						' to 300 is rejected because 150 lies inside, and 50 to 300 because it
						' holds 100. The entry itself is skipped by GUID, so re-confirming an
						' edited range does not clash with its own saved copy.
						Dim completelyEnclosedGroups As List(Of MediaSyncGroupMediaRange) = syncGroups.Where(Function(l) (l.GUID.Equals(.GUID) = False) _
																																			  AndAlso ((IsInRange(.MediaStartID, l.MediaStartID, l.MediaEndID) Or IsInRange(.MediaEndID, l.MediaStartID, l.MediaEndID) Or IsInRange(l.MediaStartID, .MediaStartID, .MediaEndID)))).ToList()
						' Any single clash is enough to refuse the range.
						If completelyEnclosedGroups.Count > 0 Then
							MessageBox.Show(BackupResources.YouCannotHaveOverlappingMediaIdRangesErrorText, Me.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
							Exit Sub
						End If
					End If
				End With
			Case SyncItemTypesEnum.MediaType
				With DirectCast(ViewModel.Model, MediaSyncGroupMediaType)

					'Check for possible dependant items
					Dim owningWindow = TryCast(Owner, BackupSettingsWindow)
					Dim syncGroups As List(Of MediaSyncGroupMediaType) = Nothing
					If owningWindow.SyncItems IsNot Nothing Then
						syncGroups = owningWindow.SyncItems.Where(Function(m) m.Model.SyncItemType = SyncItemTypesEnum.MediaType).Select(Of MediaSyncGroupMediaType)(Function(m) TryCast(m.Model, MediaSyncGroupMediaType)).ToList()
					End If

					If syncGroups IsNot Nothing Then
						' Two entries clash when they share a MediaItemType. This entry is skipped
						' by GUID so that confirming an unchanged edit does not match its own
						' saved copy.
						Dim completelyEnclosedGroups As List(Of MediaSyncGroupMediaType) = syncGroups.Where(Function(l) (l.GUID.Equals(ViewModel.Model.GUID) = False) _
																																   AndAlso (l.MediaItemType = DirectCast(ViewModel.Model, MediaSyncGroupMediaType).MediaItemType)).ToList()
						If completelyEnclosedGroups.Count > 0 Then
							MessageBox.Show(BackupResources.CannotHaveMultipleItemsOfSameMediaItemTypeErrorText, Me.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
							Exit Sub
						End If
					End If
				End With

		End Select

		' Setting DialogResult closes a window shown with ShowDialog and returns this value to the
		' caller.
		Me.DialogResult = True
	End Sub

	Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
		Me.DialogResult = False
	End Sub

	Private Sub SyncItemsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		'Set Correct Culture for Window
		Call SetFrameworkElementCulture(Me)

		' Runs on Loaded, after InitializeComponent has built the controls that the culture
		' setting and control-box removal act on.
		RemoveWindowControlBoxes(Me)

	End Sub

	''' <summary>
	''' OnSourceInitialized runs once the native window handle exists, so the dark-theme background
	''' hook is attached only after the base call.
	''' </summary>
	Protected Overrides Sub OnSourceInitialized(e As EventArgs)
		MyBase.OnSourceInitialized(e)
		If (TelerikMethods.Current.IsDarkTheme) Then
			BackgroundColourManager.HookWindowForBackground(Me)
		End If
	End Sub
End Class
End Namespace
