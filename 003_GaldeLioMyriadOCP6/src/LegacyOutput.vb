' Holds the fields describing one output, and reports each change through INotifyPropertyChanged
' so it can be bound in a list. Every property follows the same pattern: compare the new value
' with the stored one, store it, and raise PropertyChanged with the property's own name. String
' properties also raise when the stored value is still Nothing. Boolean and enum properties raise
' only on a real change. There is no other logic, and the class owns no other state.
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports System.ComponentModel

Public Class LegacyOutput
    Implements ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Callers inside the assembly can raise a notification with any name. It must match a property
    ''' name for bindings to refresh.
    ''' </summary>
    Protected Friend Overloads Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
    End Sub

    Public Property IsChecked As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            ' A Boolean starts as False, so assigning False first raises nothing.
            If Not _IsChecked.Equals(value) Then
                _IsChecked = value
                NotifyPropertyChanged("IsChecked")
            End If
        End Set
    End Property
    Private _IsChecked As Boolean

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ' String.Equals compares ordinally and case-sensitively. With "A" stored, assigning
            ' "A" raises nothing, "a" raises, and Nothing raises because "A".Equals(Nothing) is
            ' False. While the field is Nothing, every assignment raises, even Nothing again.
            If _Name Is Nothing OrElse Not _Name.Equals(value) Then
                _Name = value
                NotifyPropertyChanged("Name")
            End If
        End Set
    End Property
    Private _Name As String

    Public Property ServiceName As String
        Get
            Return _ServiceName
        End Get
        Set(value As String)
            If _ServiceName Is Nothing OrElse Not _ServiceName.Equals(value) Then
                _ServiceName = value
                NotifyPropertyChanged("ServiceName")
            End If
        End Set
    End Property
    Private _ServiceName As String

    Public Property Info As String
        Get
            Return _Info
        End Get
        Set(value As String)
            If _Info Is Nothing OrElse Not _Info.Equals(value) Then
                _Info = value
                NotifyPropertyChanged("Info")
            End If
        End Set
    End Property
    Private _Info As String

    ''' <summary>
    ''' RegKeyPath and RegKeyName are stored and notified as separate values. Setting one does not
    ''' change or notify the other.
    ''' </summary>
    Public Property RegKeyPath As String
        Get
            Return _RegKeyPath
        End Get
        Set(value As String)
            If _RegKeyPath Is Nothing OrElse Not _RegKeyPath.Equals(value) Then
                _RegKeyPath = value
                NotifyPropertyChanged("RegKeyPath")
            End If
        End Set
    End Property
    Private _RegKeyPath As String

    Public Property OutputType As OutputTypeEnum
        Get
            Return _OutputType
        End Get
        Set(value As OutputTypeEnum)
            ' The enum field starts at its default value, so assigning that value first raises no
            ' notification.
            If Not _OutputType.Equals(value) Then
                _OutputType = value
                NotifyPropertyChanged("OutputType")
            End If
        End Set
    End Property
    Private _OutputType As OutputTypeEnum

    Public Property RegKeyName As String
        Get
            Return _RegKeyName
        End Get
        Set(value As String)
            If _RegKeyName Is Nothing OrElse Not _RegKeyName.Equals(value) Then
                _RegKeyName = value
                NotifyPropertyChanged("RegKeyName")
            End If
        End Set
    End Property
    Private _RegKeyName As String

    Public Property TypeDesc As String
        Get
            Return _TypeDesc
        End Get
        Set(value As String)
            If _TypeDesc Is Nothing OrElse Not _TypeDesc.Equals(value) Then
                _TypeDesc = value
                NotifyPropertyChanged("TypeDesc")
            End If
        End Set
    End Property
    Private _TypeDesc As String

    ''' <summary>
    ''' BaseOutputType and OutputTypeReference share their names with the settings fields that the
    ''' view models pass to OcpShared.IsOutputAllowed.
    ''' </summary>
    Public Property BaseOutputType As OutputTypeEnum
        Get
            Return _BaseOutputType
        End Get
        Set(value As OutputTypeEnum)
            If Not _BaseOutputType.Equals(value) Then
                _BaseOutputType = value
                NotifyPropertyChanged("BaseOutputType")
            End If
        End Set
    End Property
    Private _BaseOutputType As OutputTypeEnum

    Public Property OutputTypeReference As String
        Get
            Return _OutputTypeReference
        End Get
        Set(value As String)
            ' This uses the same rule as the other strings: while the field is Nothing, any
            ' assignment raises a notification.
            If _OutputTypeReference Is Nothing OrElse Not _OutputTypeReference.Equals(value) Then
                _OutputTypeReference = value
                NotifyPropertyChanged("OutputTypeReference")
            End If
        End Set
    End Property
    Private _OutputTypeReference As String

End Class
