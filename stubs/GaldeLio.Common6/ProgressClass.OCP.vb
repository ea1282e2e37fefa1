' Stand-in for GaldeLio.Common6's progress (GaldeLio library): a long action's caption, percentage
' and cancellation, shown by ProgressBarWindow.
Imports System.ComponentModel

Partial Public Class ProgressClass
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Public Sub New(caption As String)
    _CurrentActionCaption = caption
  End Sub

  Public Property CancellationTokenSource As Threading.CancellationTokenSource

  Private _CurrentActionCaption As String
  Public Property CurrentActionCaption As String
    Get
      Return _CurrentActionCaption
    End Get
    Set(value As String)
      _CurrentActionCaption = value
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(CurrentActionCaption)))
    End Set
  End Property

  Private _CurrentActionProgress As Double
  Public Property CurrentActionProgress As Double
    Get
      Return _CurrentActionProgress
    End Get
    Set(value As Double)
      _CurrentActionProgress = value
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(CurrentActionProgress)))
    End Set
  End Property

  Public Property IsFinished As Boolean

  Public Sub SetFinished()
    IsFinished = True
    CurrentActionProgress = 100
  End Sub

End Class
