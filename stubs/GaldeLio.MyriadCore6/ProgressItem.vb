' Stand-in for GaldeLio.MyriadCore6's ProgressItem (the GaldeLio library can't be had): a bindable progress value.
Imports System.ComponentModel

Partial Public Class ProgressItem
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Private _Value As Double
  Private _Maximum As Double = 100
  Private _Text As String

  Public Property Value As Double
    Get
      Return _Value
    End Get
    Set(v As Double)
      _Value = v
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Value)))
    End Set
  End Property

  Public Property Maximum As Double
    Get
      Return _Maximum
    End Get
    Set(v As Double)
      _Maximum = v
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Maximum)))
    End Set
  End Property

  Public Property Text As String
    Get
      Return _Text
    End Get
    Set(v As String)
      _Text = v
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Text)))
    End Set
  End Property

End Class
