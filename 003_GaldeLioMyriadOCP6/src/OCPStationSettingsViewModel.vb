' Wraps one station's settings object and one output object so that both can be used for data
' binding. Each wrapper exposes the wrapped object's values as properties and relays its change
' notifications. The wrapped object is held in a WithEvents field, so its PropertyChanged events
' are raised again from the view model under the same property name. Replacing the wrapped object
' raises one notification with a null name, which INotifyPropertyChanged listeners take to mean
' that every property changed. The settings view model reads and writes directly to the settings
' object taken from the station at construction and keeps no values of its own.
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadOCP6.OCP

''' <summary>
''' Binding wrapper around a single output. The Model setter is Protected, so after construction
''' only a derived class can swap in a different output.
''' </summary>
Public Class OcpOutputViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Passing Nothing as the name tells binding clients to refresh every property, not just one.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    ''' <summary>
    ''' Assigns through the Model property rather than the field, so the setter's WithEvents hookup
    ''' runs. Nothing can have subscribed yet, so the notification the setter raises reaches no
    ''' handler.
    ''' </summary>
    Sub New(ByVal output As Outputs.OcpOutputBase)
        Model = output
    End Sub

    ''' <summary>
    ''' Because the field is WithEvents, each assignment detaches _Output_PropertyChanged from the
    ''' previous output and attaches it to the new one. Only the current output's changes are
    ''' relayed.
    ''' </summary>
    Private WithEvents _Model As GaldeLio.MyriadOCP6.Outputs.OcpOutputBase

    Public Property Model As GaldeLio.MyriadOCP6.Outputs.OcpOutputBase
        Get
            Return _Model
        End Get
        Protected Set(ByVal value As GaldeLio.MyriadOCP6.Outputs.OcpOutputBase)
            ' The Nothing test comes first because calling Equals on an empty field would throw.
            ' The first assignment is therefore always stored, and assigning an equal output
            ' afterwards raises nothing.
            If _Model Is Nothing OrElse Not _Model.Equals(value) Then
                _Model = value
                ' A null name refreshes all bound properties at once, since each getter below
                ' reads from the newly assigned output.
                NotifyPropertyChanged(Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed from the output's type enum on every read; the result is not cached.
    ''' </summary>
    Public ReadOnly Property OutputTypeText As String
        Get
            Return _Model.OutputType.EnumDescription
        End Get
    End Property

    Public ReadOnly Property Status As MyriadDatabaseCore6.OCP.UpdateStatusEnum
        Get
            Return Model.Status
        End Get
    End Property

    Public ReadOnly Property DestinationText As String
        Get
            Return _Model.DestinationText
        End Get
    End Property

    Public ReadOnly Property UpdateStatus As MyriadDatabaseCore6.Outputs.OutputStatus
        Get
            Return _Model.UpdateStatus
        End Get
    End Property

    ''' <summary>
    ''' Re-raises the output's notification with the same property name. A wrapper property whose
    ''' name the output never reports is refreshed only when Model is replaced.
    ''' </summary>
    Private Sub _Output_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Model.PropertyChanged
        NotifyPropertyChanged(e.PropertyName)
    End Sub

End Class

''' <summary>
''' Binding wrapper over one station's settings. Each setting property passes its get and set
''' straight to the settings object.
''' </summary>
Public Class OCPStationSettingsViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    ''' <summary>
    ''' Station is assigned before Model. A Nothing station throws on the next line when Settings is
    ''' read. Settings is read only here, and nothing below re-reads it from the station.
    ''' </summary>
    Sub New(ByVal station As OCPStation)
        Me.Station = station
        Me.Model = station.Settings
    End Sub

    ''' <summary>
    ''' WithEvents lets _Model_PropertyChanged follow the current settings object. The setter is
    ''' Private, so only the constructor assigns it.
    ''' </summary>
    Private WithEvents _Model As OCPStationSettings
    Public Property Model As OCPStationSettings
        Get
            Return _Model
        End Get
        Private Set(ByVal value As OCPStationSettings)
            ' The Nothing test guards the Equals call. An equal settings object is ignored and
            ' raises no notification.
            If _Model Is Nothing OrElse Not _Model.Equals(value) Then
                _Model = value
                NotifyPropertyChanged(Nothing)
            End If
        End Set
    End Property

    Private _Station As OCPStation
    Public Property Station As OCPStation
        Get
            Return _Station
        End Get
        Private Set(ByVal value As OCPStation)
            If _Station Is Nothing OrElse Not _Station.Equals(value) Then
                _Station = value
                ' Unlike Model, raises only the Station name, because no other property in this
                ' class reads _Station.
                NotifyPropertyChanged(NameOf(Station))
            End If
        End Set
    End Property

    Private _StationReference As String
    ''' <summary>
    ''' Like the properties after it, this passes get and set to the settings object and raises no
    ''' notification itself. Bound views see the change only if the settings object raises
    ''' PropertyChanged with this same name, which _Model_PropertyChanged relays.
    ''' </summary>
    Public Property StationReference As String
        Get
            Return _Model.StationReference
        End Get
        Set(ByVal value As String)
            _Model.StationReference = value
        End Set
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return _Model.IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _Model.IsEnabled = value
        End Set
    End Property

    Public Property IsCollapsed As Boolean
        Get
            Return _Model.IsCollapsed
        End Get
        Set(ByVal value As Boolean)
            _Model.IsCollapsed = value
        End Set
    End Property

    Public Property MissingImageFilename As String
        Get
            Return _Model.MissingImageFilename
        End Get
        Set(ByVal value As String)
            _Model.MissingImageFilename = value
        End Set
    End Property

    Public Property TurnOnTravelFlag As Boolean
        Get
            Return _Model.TurnOnTravelFlag
        End Get
        Set(ByVal value As Boolean)
            _Model.TurnOnTravelFlag = value
        End Set
    End Property

    Public Property TravelFlagPrefix As String
        Get
            Return _Model.TravelFlagPrefix
        End Get
        Set(ByVal value As String)
            _Model.TravelFlagPrefix = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as given, with no range check at this layer, so zero or negative values
    ''' reach the settings unchanged.
    ''' </summary>
    Public Property TravelFlagTimeout As Integer
        Get
            Return _Model.TravelFlagTimeout
        End Get
        Set(ByVal value As Integer)
            _Model.TravelFlagTimeout = value
        End Set
    End Property

    Public Property RemoveArtistTitleChevrons As Boolean
        Get
            Return _Model.RemoveArtistTitleChevrons
        End Get
        Set(ByVal value As Boolean)
            _Model.RemoveArtistTitleChevrons = value
        End Set
    End Property

    Public Property RemoveShowPresenterChevrons As Boolean
        Get
            Return _Model.RemoveShowPresenterChevrons
        End Get
        Set(ByVal value As Boolean)
            _Model.RemoveShowPresenterChevrons = value
        End Set
    End Property

    Public Property UpdateFileOutputs As Boolean
        Get
            Return _Model.UpdateFileOutputs
        End Get
        Set(value As Boolean)
            _Model.UpdateFileOutputs = value
        End Set
    End Property

    Public Property UpdateDabOutputs As Boolean
        Get
            Return _Model.UpdateDabOutputs
        End Get
        Set(value As Boolean)
            _Model.UpdateDabOutputs = value
        End Set
    End Property

    Public Property UpdateEncoderOutputs As Boolean
        Get
            Return _Model.UpdateEncoderOutputs
        End Get
        Set(value As Boolean)
            _Model.UpdateEncoderOutputs = value
        End Set
    End Property

    Public Property UpdateHttpOutputs As Boolean
        Get
            Return _Model.UpdateHttpOutputs
        End Get
        Set(value As Boolean)
            _Model.UpdateHttpOutputs = value
        End Set
    End Property

    Public Property UpdateSerialOutputs As Boolean
        Get
            Return _Model.UpdateSerialOutputs
        End Get
        Set(value As Boolean)
            _Model.UpdateSerialOutputs = value
        End Set
    End Property

    ''' <summary>
    ''' Period values are forwarded without validation. The matching Update...Outputs flag is a
    ''' separate property, and this class does not link the two.
    ''' </summary>
    Public Property UpdateFileOutputsPeriod As Integer
        Get
            Return _Model.UpdateFileOutputsPeriod
        End Get
        Set(value As Integer)
            _Model.UpdateFileOutputsPeriod = value
        End Set
    End Property

    Public Property UpdateDabOutputsPeriod As Integer
        Get
            Return _Model.UpdateDabOutputsPeriod
        End Get
        Set(value As Integer)
            _Model.UpdateDabOutputsPeriod = value
        End Set
    End Property

    Public Property UpdateEncoderOutputsPeriod As Integer
        Get
            Return _Model.UpdateEncoderOutputsPeriod
        End Get
        Set(value As Integer)
            _Model.UpdateEncoderOutputsPeriod = value
        End Set
    End Property

    Public Property UpdateHttpOutputsPeriod As Integer
        Get
            Return _Model.UpdateHttpOutputsPeriod
        End Get
        Set(value As Integer)
            _Model.UpdateHttpOutputsPeriod = value
        End Set
    End Property

    Public Property UpdateSerialOutputsPeriod As Integer
        Get
            Return _Model.UpdateSerialOutputsPeriod
        End Get
        Set(value As Integer)
            _Model.UpdateSerialOutputsPeriod = value
        End Set
    End Property

    Public Property UpdateOnStartTimeChange As Boolean
        Get
            Return _Model.UpdateOnStartTimeChange
        End Get
        Set(value As Boolean)
            _Model.UpdateOnStartTimeChange = value
        End Set
    End Property

    Public Property UpdateOnPresenterChange As Boolean
        Get
            Return _Model.UpdateOnPresenterChange
        End Get
        Set(value As Boolean)
            _Model.UpdateOnPresenterChange = value
        End Set
    End Property

    Public Property UpdateOnShowTitleChange As Boolean
        Get
            Return _Model.UpdateOnShowTitleChange
        End Get
        Set(value As Boolean)
            _Model.UpdateOnShowTitleChange = value
        End Set
    End Property

    Public ReadOnly Property AvailablePorts As List(Of Integer)
        Get
            ' Builds a new list on every read. Range(1, 20) yields the 20 values 1 through 20
            ' inclusive, and the Select maps each value to itself. The result does not depend on
            ' the settings, and each read returns a different List instance.
            Return Enumerable.Range(1, 20).Select(Function(i) i).ToList
        End Get
    End Property

    Public Property LoggingEnabled As Boolean
        Get
            Return _Model.LoggingEnabled
        End Get
        Set(value As Boolean)
            _Model.LoggingEnabled = value
        End Set
    End Property

    Public Property LoggingPath As String
        Get
            Return _Model.LoggingPath
        End Get
        Set(value As String)
            _Model.LoggingPath = value
        End Set
    End Property

    Public Property PurgeLogs As Boolean
        Get
            Return _Model.PurgeLogs
        End Get
        Set(value As Boolean)
            _Model.PurgeLogs = value
        End Set
    End Property

    Public Property PurgeLogsAge As Integer
        Get
            Return _Model.PurgeLogsAge
        End Get
        Set(value As Integer)
            _Model.PurgeLogsAge = value
        End Set
    End Property

    Public Property FacebookPage As MyriadDatabaseCore6.OCP.SocialMedia.FacebookPageDescriptor
        Get
            Return _Model.FacebookPage
        End Get
        Set(value As MyriadDatabaseCore6.OCP.SocialMedia.FacebookPageDescriptor)
            _Model.FacebookPage = value
        End Set
    End Property

    ''' <summary>
    ''' Relays each settings notification under its own name. Every pass-through property here has
    ''' the same name as the settings member it reads, so a change reported for that name refreshes
    ''' the matching binding.
    ''' </summary>
    Private Sub _Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Model.PropertyChanged
        NotifyPropertyChanged(e.PropertyName)
    End Sub

End Class
