' Stand-in for the database library's importer group settings: where a group takes its files from
' and what media it makes of them.
Imports System.ComponentModel

Namespace ImporterGroups

  Public Class GroupSettings
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Enum SourceTypeEnum
      Nas
      Ftp
      Dropbox
      OneDrive
    End Enum

    Public Enum SourceFileSelectionTypeEnum
      AllNewFiles
      NewestFileOnly
    End Enum

    Public Enum MediaItemTypeEnum
      Song
      Link
      Jingle
      Advert
    End Enum

    Public Enum MediaRangeTypeEnum
      NextFreeId
      WithinRange
    End Enum

    Public Property SourceType As SourceTypeEnum
    ''' <summary>The folder (NAS) or remote path (FTP) to take files from.</summary>
    Public Property SourceFolder As String = ""
    ''' <summary>File masks separated by ';', e.g. "*.wav;*.mp3".</summary>
    Public Property FileMask As String = "*.*"
    Public Property IncludeSubDirectories As Boolean
    Public Property SourceFileSelectionType As SourceFileSelectionTypeEnum
    Public Property FtpServer As String = ""
    Public Property FtpPort As Integer = 21
    Public Property RequiresCredentials As Boolean
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property DestinationMediaItemType As MediaItemTypeEnum
    Public Property DestinationMediaRangeType As MediaRangeTypeEnum
    Public Property DestinationRangeStart As Integer
    Public Property DestinationRangeEnd As Integer

    Private _IsCollapsed As Boolean
    Public Property IsCollapsed As Boolean
      Get
        Return _IsCollapsed
      End Get
      Set(value As Boolean)
        _IsCollapsed = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsCollapsed)))
      End Set
    End Property

    ''' <summary>Clears the login name and password; cloud account details are not kept in the settings here.</summary>
    Public Sub ClearCredentials(loginCredentials As Boolean)
      If loginCredentials Then
        Username = ""
        Password = ""
      End If
    End Sub

  End Class

End Namespace
