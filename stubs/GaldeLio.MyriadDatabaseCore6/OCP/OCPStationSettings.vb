' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP station settings (Myriad database, can't be had):
' what OCP does for one station; OcpStorage keeps them as a file.

Namespace OCP

  Public Class OCPStationSettings
    Inherits Common6.NotifyingSettings

    Private _StationReference As String = ""
    Public Property StationReference As String
      Get
        Return _StationReference
      End Get
      Set(value As String)
        SetField(_StationReference, value)
      End Set
    End Property

    Private _IsEnabled As Boolean = True
    Public Property IsEnabled As Boolean
      Get
        Return _IsEnabled
      End Get
      Set(value As Boolean)
        SetField(_IsEnabled, value)
      End Set
    End Property

    Private _IsCollapsed As Boolean
    Public Property IsCollapsed As Boolean
      Get
        Return _IsCollapsed
      End Get
      Set(value As Boolean)
        SetField(_IsCollapsed, value)
      End Set
    End Property

    Private _MissingImageFilename As String = ""
    Public Property MissingImageFilename As String
      Get
        Return _MissingImageFilename
      End Get
      Set(value As String)
        SetField(_MissingImageFilename, value)
      End Set
    End Property

    Private _TurnOnTravelFlag As Boolean
    Public Property TurnOnTravelFlag As Boolean
      Get
        Return _TurnOnTravelFlag
      End Get
      Set(value As Boolean)
        SetField(_TurnOnTravelFlag, value)
      End Set
    End Property

    Private _TravelFlagPrefix As String = ""
    Public Property TravelFlagPrefix As String
      Get
        Return _TravelFlagPrefix
      End Get
      Set(value As String)
        SetField(_TravelFlagPrefix, value)
      End Set
    End Property

    Private _TravelFlagTimeout As Integer = 300
    Public Property TravelFlagTimeout As Integer
      Get
        Return _TravelFlagTimeout
      End Get
      Set(value As Integer)
        SetField(_TravelFlagTimeout, value)
      End Set
    End Property

    Private _RemoveArtistTitleChevrons As Boolean
    Public Property RemoveArtistTitleChevrons As Boolean
      Get
        Return _RemoveArtistTitleChevrons
      End Get
      Set(value As Boolean)
        SetField(_RemoveArtistTitleChevrons, value)
      End Set
    End Property

    Private _RemoveShowPresenterChevrons As Boolean
    Public Property RemoveShowPresenterChevrons As Boolean
      Get
        Return _RemoveShowPresenterChevrons
      End Get
      Set(value As Boolean)
        SetField(_RemoveShowPresenterChevrons, value)
      End Set
    End Property

    Private _UpdateFileOutputs As Boolean
    Public Property UpdateFileOutputs As Boolean
      Get
        Return _UpdateFileOutputs
      End Get
      Set(value As Boolean)
        SetField(_UpdateFileOutputs, value)
      End Set
    End Property

    Private _UpdateDabOutputs As Boolean
    Public Property UpdateDabOutputs As Boolean
      Get
        Return _UpdateDabOutputs
      End Get
      Set(value As Boolean)
        SetField(_UpdateDabOutputs, value)
      End Set
    End Property

    Private _UpdateEncoderOutputs As Boolean
    Public Property UpdateEncoderOutputs As Boolean
      Get
        Return _UpdateEncoderOutputs
      End Get
      Set(value As Boolean)
        SetField(_UpdateEncoderOutputs, value)
      End Set
    End Property

    Private _UpdateHttpOutputs As Boolean
    Public Property UpdateHttpOutputs As Boolean
      Get
        Return _UpdateHttpOutputs
      End Get
      Set(value As Boolean)
        SetField(_UpdateHttpOutputs, value)
      End Set
    End Property

    Private _UpdateSerialOutputs As Boolean
    Public Property UpdateSerialOutputs As Boolean
      Get
        Return _UpdateSerialOutputs
      End Get
      Set(value As Boolean)
        SetField(_UpdateSerialOutputs, value)
      End Set
    End Property

    Private _UpdateFileOutputsPeriod As Integer = 60
    Public Property UpdateFileOutputsPeriod As Integer
      Get
        Return _UpdateFileOutputsPeriod
      End Get
      Set(value As Integer)
        SetField(_UpdateFileOutputsPeriod, value)
      End Set
    End Property

    Private _UpdateDabOutputsPeriod As Integer = 60
    Public Property UpdateDabOutputsPeriod As Integer
      Get
        Return _UpdateDabOutputsPeriod
      End Get
      Set(value As Integer)
        SetField(_UpdateDabOutputsPeriod, value)
      End Set
    End Property

    Private _UpdateEncoderOutputsPeriod As Integer = 60
    Public Property UpdateEncoderOutputsPeriod As Integer
      Get
        Return _UpdateEncoderOutputsPeriod
      End Get
      Set(value As Integer)
        SetField(_UpdateEncoderOutputsPeriod, value)
      End Set
    End Property

    Private _UpdateHttpOutputsPeriod As Integer = 60
    Public Property UpdateHttpOutputsPeriod As Integer
      Get
        Return _UpdateHttpOutputsPeriod
      End Get
      Set(value As Integer)
        SetField(_UpdateHttpOutputsPeriod, value)
      End Set
    End Property

    Private _UpdateSerialOutputsPeriod As Integer = 60
    Public Property UpdateSerialOutputsPeriod As Integer
      Get
        Return _UpdateSerialOutputsPeriod
      End Get
      Set(value As Integer)
        SetField(_UpdateSerialOutputsPeriod, value)
      End Set
    End Property

    Private _UpdateOnStartTimeChange As Boolean
    Public Property UpdateOnStartTimeChange As Boolean
      Get
        Return _UpdateOnStartTimeChange
      End Get
      Set(value As Boolean)
        SetField(_UpdateOnStartTimeChange, value)
      End Set
    End Property

    Private _UpdateOnPresenterChange As Boolean
    Public Property UpdateOnPresenterChange As Boolean
      Get
        Return _UpdateOnPresenterChange
      End Get
      Set(value As Boolean)
        SetField(_UpdateOnPresenterChange, value)
      End Set
    End Property

    Private _UpdateOnShowTitleChange As Boolean
    Public Property UpdateOnShowTitleChange As Boolean
      Get
        Return _UpdateOnShowTitleChange
      End Get
      Set(value As Boolean)
        SetField(_UpdateOnShowTitleChange, value)
      End Set
    End Property

    Private _LoggingEnabled As Boolean
    Public Property LoggingEnabled As Boolean
      Get
        Return _LoggingEnabled
      End Get
      Set(value As Boolean)
        SetField(_LoggingEnabled, value)
      End Set
    End Property

    Private _LoggingPath As String = ""
    Public Property LoggingPath As String
      Get
        Return _LoggingPath
      End Get
      Set(value As String)
        SetField(_LoggingPath, value)
      End Set
    End Property

    Private _PurgeLogs As Boolean
    Public Property PurgeLogs As Boolean
      Get
        Return _PurgeLogs
      End Get
      Set(value As Boolean)
        SetField(_PurgeLogs, value)
      End Set
    End Property

    Private _PurgeLogsAge As Integer = 30
    Public Property PurgeLogsAge As Integer
      Get
        Return _PurgeLogsAge
      End Get
      Set(value As Integer)
        SetField(_PurgeLogsAge, value)
      End Set
    End Property

    Private _FacebookPage As SocialMedia.FacebookPageDescriptor
    Public Property FacebookPage As SocialMedia.FacebookPageDescriptor
      Get
        Return _FacebookPage
      End Get
      Set(value As SocialMedia.FacebookPageDescriptor)
        SetField(_FacebookPage, value)
      End Set
    End Property

  End Class

End Namespace
