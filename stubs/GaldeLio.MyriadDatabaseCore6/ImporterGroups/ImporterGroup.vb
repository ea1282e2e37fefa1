' Stand-in for the database library's importer group (a group of the AutoImporter), stored as JSON.
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadMediaEngineCore6
Imports Newtonsoft.Json

Namespace ImporterGroups

  Public Class ImporterGroup
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Reference As Integer
    Public Property Guid As Guid
    Public Property LastModifiedUtc As Date

    Private _GroupName As String = ""
    Public Property GroupName As String
      Get
        Return _GroupName
      End Get
      Set(value As String)
        _GroupName = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(GroupName)))
      End Set
    End Property

    Private _IsEnabled As Boolean
    Public Property IsEnabled As Boolean
      Get
        Return _IsEnabled
      End Get
      Set(value As Boolean)
        If _IsEnabled = value Then Return
        _IsEnabled = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsEnabled)))
      End Set
    End Property

    Public Property Settings As New GroupSettings
    Public Property LastCheckedDateUtc As Date
    Public Property LastSuccessfulImportDateUtc As Date
    Public Property LastSuccessfulImportMediaId As Integer
    ''' <summary>The source files already imported (path and write time), so none is imported twice.</summary>
    Public Property ImportedFiles As New List(Of String)
    Public Property NotificationSubscriptions As List(Of NotificationSubscription)

    <JsonIgnore> Public Property Logging As AppLog
    <JsonIgnore> Public Property LoggingViewModel As AppLogViewModel

    Public Sub SetupLoggingViewModel()
      If Logging Is Nothing Then Logging = New AppLog
      LoggingViewModel = New AppLogViewModel(Logging)
    End Sub

  End Class

End Namespace
