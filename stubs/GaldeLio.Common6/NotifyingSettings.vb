' Part of the GaldeLio.Common6 stand-in: the base of the stand-ins' settings classes whose properties
' windows bind; a property set to a new value raises PropertyChanged.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public MustInherit Class NotifyingSettings
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Sub SetField(Of T)(ByRef field As T, value As T, <CallerMemberName> Optional name As String = Nothing)
    If Equals(field, value) Then Return
    field = value
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
  End Sub

End Class
