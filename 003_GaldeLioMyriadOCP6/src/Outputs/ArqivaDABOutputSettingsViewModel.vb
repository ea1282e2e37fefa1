' Exposes an ArqivaDABOutput to a settings editor. Setting Model fills two ObservableCollections,
' alternate strings and gateways, with new lists built from the settings. Adding or removing items
' therefore changes these lists, not the settings' own collections. Changes to the alternate
' strings list, and every model PropertyChanged, are raised again on this view model. KeyId and
' OnlySendAlternateStringWhenEmpty read and write the settings directly, and IsFullyEditable is
' decided once in the constructor.
Imports System.Collections.ObjectModel
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

Public Class ArqivaDABOutputSettingsViewModel : Inherits OcpOutputSettingsViewModelBase

    Public Sub New(output As ArqivaDABOutput)
        Model = output
        IsFullyEditable = OcpShared.IsOutputAllowed(output.Station.IsProMode, output.Station.GetOutputsSummary, output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference) = OutputIsAllowedResultEnum.Allowed
    End Sub

    ''' <summary>
    ''' Any add, remove or reset in the list is reported as a change of the AlternateStrings
    ''' property, so bindings to it refresh.
    ''' </summary>
    Private Sub _AlternateStrings_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _AlternateStrings.CollectionChanged
        NotifyPropertyChanged("AlternateStrings")
    End Sub

    Public Overloads Property Model() As ArqivaDABOutput
        Get
            Return MyBase.Model
        End Get
        Set(Value As ArqivaDABOutput)
            ' The comparison uses MyBase.Model directly, so the first assignment while the base
            ' model is Nothing always goes through.
            If MyBase.Model Is Nothing OrElse Not MyBase.Model.Equals(Value) Then
                MyBase.Model = Value
                Me._Model = Value
                ' A Nothing model sets both collections to Nothing, so bindings see no items
                ' instead of stale ones from the previous model.
                If _Model IsNot Nothing Then
                    AlternateStrings = New ObservableCollection(Of String)(_Model.Settings.AlternateStrings)
                    Gateways = New ObservableCollection(Of ArqivaDABOutputSettings.DsgInfo)(_Model.Settings.Gateways)
                Else
                    AlternateStrings = Nothing
                    Gateways = Nothing
                End If
                NotifyPropertyChanged("Model")
                ' ArqivaDabModel returns the same object as Model, so it is notified together with
                ' it.
                NotifyPropertyChanged("ArqivaDabModel")
            End If
        End Set
    End Property

    Public ReadOnly Property ArqivaDabModel() As ArqivaDABOutput
        Get
            Return Model
        End Get
    End Property

#Region "new"
    Property KeyId As String
        Get
            Return Model.Settings.KeyId
        End Get
        Set
            Model.Settings.KeyId = Value
        End Set
    End Property

    Public Property Gateways As ObservableCollection(Of ArqivaDABOutputSettings.DsgInfo)
        Get
            Return _Gateways
        End Get
        Set(value As ObservableCollection(Of ArqivaDABOutputSettings.DsgInfo))
            ' This is a reference comparison. Assigning a different collection with the same items
            ' still raises Gateways.
            If _Gateways Is Nothing OrElse Not _Gateways.Equals(value) Then
                _Gateways = value
                NotifyPropertyChanged("Gateways")
            End If
        End Set
    End Property
    Private _Gateways As ObservableCollection(Of ArqivaDABOutputSettings.DsgInfo)

    Private WithEvents _Model As ArqivaDABOutput

    Public Overloads Property AlternateStrings As ObservableCollection(Of String)
        Get
            Return _AlternateStrings
        End Get

        Set(value As ObservableCollection(Of String))
            If _AlternateStrings Is Nothing OrElse Not _AlternateStrings.Equals(value) Then
                ' The old list is still hooked when Clear runs, so its Reset raises
                ' AlternateStrings once. The notification below raises it again for the new list.
                ' For example, replacing a two-item list empties it and raises two notifications.
                _AlternateStrings?.Clear()
                _AlternateStrings = value
                NotifyPropertyChanged("AlternateStrings")
            End If
        End Set
    End Property

    Private WithEvents _AlternateStrings As ObservableCollection(Of String)

    Property OnlySendAlternateStringWhenEmpty As Boolean
        Get
            Return Model.Settings.OnlySendAlternateStringWhenEmpty
        End Get
        Set
            Model.Settings.OnlySendAlternateStringWhenEmpty = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Model property names are passed through unchanged to this view model's listeners.
    ''' </summary>
    Private Sub _Model_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Model.PropertyChanged
        NotifyPropertyChanged(e.PropertyName)
    End Sub

End Class

End Namespace
