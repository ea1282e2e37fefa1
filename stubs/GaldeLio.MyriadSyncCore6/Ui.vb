Imports System.ComponentModel
' Stand-in for GaldeLio.MyriadSyncCore6.Ui: the media sync group row model, and the Dropbox
' browser sign-in, which can't succeed here (no Dropbox app keys or service).
Namespace Ui
  Public Class MediaSyncItemsViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Model As MediaSyncGroupBase
    Public Property Model As MediaSyncGroupBase
      Get
        Return _Model
      End Get
      Set(value As MediaSyncGroupBase)
        _Model = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Model)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Description)))
      End Set
    End Property

    Public ReadOnly Property Description As String
      Get
        Return _Model?.Description
      End Get
    End Property
  End Class

  Public Class DropboxAuthenticatorUi
    Public Function AuthenticateWithDefaultBrowserAsync(owner As Object, settings As FileSystemSettings) As Task(Of Boolean)
      Return Task.FromException(Of Boolean)(New UnauthorizedAccessException("Dropbox sign-in is not available in this build."))
    End Function
  End Class
End Namespace
