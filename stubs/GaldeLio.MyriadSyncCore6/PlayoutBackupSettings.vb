' Stand-in for GaldeLio.MyriadSyncCore6's Playout Backup settings: one JSON file per profile,
' PlayoutBackupSettings.json in the profile's folder.
Imports System.ComponentModel
Imports System.IO
Imports GaldeLio.MyriadDatabaseCore6
Imports Newtonsoft.Json
Public Class PlayoutBackupSettings
  Implements INotifyPropertyChanged
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Friend Shared ReadOnly JsonSettings As New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Auto, .ObjectCreationHandling = ObjectCreationHandling.Replace, .Formatting = Formatting.Indented}

  Private _profileFile As String

  Private Sub NotifyPropertyChanged(name As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
  End Sub

  Private _FileSystems As New ObjectModel.ObservableCollection(Of FileSystem)
  Public Property FileSystems As ObjectModel.ObservableCollection(Of FileSystem)
    Get
      Return _FileSystems
    End Get
    Set(value As ObjectModel.ObservableCollection(Of FileSystem))
      _FileSystems = value
      NotifyPropertyChanged(NameOf(FileSystems))
    End Set
  End Property
  <JsonIgnore> Public ReadOnly Property EnabledFileSystems As List(Of FileSystem)
    Get
      Return FileSystems.Where(Function(f) f.Settings IsNot Nothing AndAlso f.Settings.IsEnabled).ToList
    End Get
  End Property
  Public Property MediaSyncItems As New List(Of MediaSyncGroupBase)
  Private _TransferDBBackups As Boolean
  Public Property TransferDBBackups As Boolean
    Get
      Return _TransferDBBackups
    End Get
    Set(value As Boolean)
      _TransferDBBackups = value
      NotifyPropertyChanged(NameOf(TransferDBBackups))
    End Set
  End Property
  Private _TransferDBBackupsSourcePath As String
  Public Property TransferDBBackupsSourcePath As String
    Get
      Return _TransferDBBackupsSourcePath
    End Get
    Set(value As String)
      _TransferDBBackupsSourcePath = value
      NotifyPropertyChanged(NameOf(TransferDBBackupsSourcePath))
    End Set
  End Property
  Public Property TransferDBBackupsMins As Integer = 60
  Public Property NotificationSubscriptions As New List(Of Notifications.Subscription)
  Private _MyriadDatabaseName As String
  Public Property MyriadDatabaseName As String
    Get
      Return _MyriadDatabaseName
    End Get
    Set(value As String)
      _MyriadDatabaseName = value
      NotifyPropertyChanged(NameOf(MyriadDatabaseName))
    End Set
  End Property
  Public Property DeleteDelaySeconds As Integer = 300
  Public Property WriteDelaySeconds As Integer = 30
  Public Property FullCheckHours As Integer = 24
  Public Property TempFolder As String = Path.Combine(Path.GetTempPath(), "MyriadPlayoutBackup")
  Public Property AutoStart As Boolean = True
  Public Property MinimiseToSystemTray As Boolean = True

  ''' <summary>Reads the profile's file; a missing file leaves the defaults and gives False.</summary>
  Public Function LoadProfileAsync(profileName As String, database As MyriadDatabase, createIfMissing As Boolean, reportErrors As Boolean) As Task(Of Boolean)
    _profileFile = Path.Combine(Common6.Profiles.GetProfileDirectory(profileName), "PlayoutBackupSettings.json")
    If Not Common6.ReadJsonFile(_profileFile, Me, $"Loading the Playout Backup settings of profile {profileName}", Not reportErrors, JsonSettings) Then Return Task.FromResult(False)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
    Return Task.FromResult(True)
  End Function

  Public Function SaveProfileAsync(silent As Boolean, reportErrors As Boolean) As Task(Of Boolean)
    If _profileFile Is Nothing Then Return Task.FromResult(False)
    Return Task.FromResult(Common6.WriteJsonFile(_profileFile, Me, "Saving the Playout Backup settings", JsonSettings))
  End Function
End Class
