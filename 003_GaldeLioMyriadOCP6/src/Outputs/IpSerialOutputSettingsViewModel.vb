' Exposes an IP/serial output's settings to a binding UI: connection fields such as mode, COM
' port, handshaking and network address, plus text formatting fields. Each is read and written
' through Model.Settings. Construction sets Model first, then decides IsFullyEditable from the
' station's state, so the output must already have a station. Notifications reach the UI by
' forwarding the model's PropertyChanged under the same names, and by treating any item change in
' the AlternateStrings copy as a change of that property.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

    Public Class IpSerialOutputSettingsViewModel : Inherits OcpOutputSettingsViewModelBase

        Public Sub New(output As IpSerialOutput)
            MyBase.New

            Model = output

            ' Computed once; later Model changes leave IsFullyEditable as it was. Allowed is the
            ' only result that grants full editing, and every other result from IsOutputAllowed
            ' leaves it False.
            Me.IsFullyEditable = OcpShared.IsOutputAllowed(output.Station.IsProMode, output.Station.GetOutputsSummary(), output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference) = OutputIsAllowedResultEnum.Allowed


        End Sub

        WithEvents _model As IpSerialOutput
        ''' <summary>
        ''' Passing Nothing fails at the alternate-strings copy, since Settings is read from the new
        ''' value.
        ''' </summary>
        Public Shadows Property Model As IpSerialOutput
            Get
                Return MyBase.Model
            End Get
            Set(value As IpSerialOutput)

                If MyBase.Model Is Nothing OrElse Not MyBase.Model.Equals(value) Then

                    ' The base is assigned first because the copy reads through MyBase.Model.
                    ' Assigning _model then hooks this class's forwarding handler to the new
                    ' output.
                    MyBase.Model = value
                    Me._model = value

                    ' The collection is a copy of the items; adding or removing entries here does
                    ' not change Settings.AlternateStrings.
                    Me.AlternateStrings = New ObservableCollection(Of String)(CType(MyBase.Model, IpSerialOutput).Settings.AlternateStrings)

                    NotifyPropertyChanged(NameOf(Model))

                End If

            End Set
        End Property

        ''' <summary>
        ''' Taken from the output itself rather than its settings, and refreshed in the UI only
        ''' through a forwarded model notification.
        ''' </summary>
        Public ReadOnly Property DestinationText As String
            Get
                Return Model.DestinationText
            End Get
        End Property

        ''' <summary>
        ''' None of these setters raises its own notification. Values live only in Model.Settings,
        ''' so two view models over the same output read each other's changes.
        ''' </summary>
        Public Property Mode As IpSerialOutputSettings.IpSerialTypeEnum
            Get
                Return Model.Settings.Mode
            End Get
            Set(value As IpSerialOutputSettings.IpSerialTypeEnum)
                Model.Settings.Mode = value
            End Set
        End Property
        Public Property SerialSettings As String
            Get
                Return Model.Settings.SerialSettings
            End Get
            Set(value As String)
                Model.Settings.SerialSettings = value
            End Set
        End Property
        Public Property ComPort As String
            Get
                Return Model.Settings.ComPort
            End Get
            Set(value As String)
                Model.Settings.ComPort = value
            End Set
        End Property
        Public Property Handshaking As IpSerialOutputSettings.HandshakeTypeEnum
            Get
                Return Model.Settings.Handshaking
            End Get
            Set(value As IpSerialOutputSettings.HandshakeTypeEnum)
                Model.Settings.Handshaking = value
            End Set
        End Property
        Public Property NetworkAddress As String
            Get
                Return Model.Settings.NetworkAddress
            End Get
            Set(value As String)
                Model.Settings.NetworkAddress = value
            End Set
        End Property

        Public Property NetworkPort As Integer
            Get
                Return Model.Settings.NetworkPort
            End Get
            Set(value As Integer)
                Model.Settings.NetworkPort = value
            End Set
        End Property
        Public Property CloseAfterSend As Boolean
            Get
                Return Model.Settings.CloseAfterSend
            End Get
            Set(value As Boolean)
                Model.Settings.CloseAfterSend = value
            End Set
        End Property

        WithEvents _AlternateStrings As ObservableCollection(Of String)

        Public Property AlternateStrings As ObservableCollection(Of String)
            Get
                Return _AlternateStrings
            End Get
            Set(value As ObservableCollection(Of String))
                ' Reference comparison: reassigning the same collection raises nothing. A new one
                ' takes over the CollectionChanged subscription.
                If _AlternateStrings Is Nothing OrElse Not _AlternateStrings.Equals(value) Then
                    _AlternateStrings = value
                    NotifyPropertyChanged(NameOf(AlternateStrings))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Item changes are reported as a change of the whole AlternateStrings property, so bound
        ''' lists refresh.
        ''' </summary>
        Private Sub _AlternateStrings_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _AlternateStrings.CollectionChanged
            NotifyPropertyChanged(NameOf(AlternateStrings))
        End Sub


        Public Property OnlySendAlternateStringWhenEmpty As Boolean
            Get
                Return Model.Settings.OnlySendAlternateStringWhenEmpty
            End Get
            Set(value As Boolean)
                Model.Settings.OnlySendAlternateStringWhenEmpty = value
            End Set
        End Property

        Public Property TravelActivateFormat As String
            Get
                Return Model.Settings.TravelActivateFormat
            End Get
            Set(value As String)
                Model.Settings.TravelActivateFormat = value
            End Set
        End Property

        Public Property TravelDeactivateFormat As String
            Get
                Return Model.Settings.TravelDeactivateFormat
            End Get
            Set(value As String)
                Model.Settings.TravelDeactivateFormat = value
            End Set
        End Property

        Public Property UseMaxChars As Boolean
            Get
                Return Model.Settings.UseMaxChars
            End Get
            Set(value As Boolean)
                Model.Settings.UseMaxChars = value
            End Set
        End Property
        Public Property MaxChars As Integer
            Get
                Return Model.Settings.MaxChars
            End Get
            Set(value As Integer)
                Model.Settings.MaxChars = value
            End Set
        End Property
        Public Property UseSlowSend As Boolean
            Get
                Return Model.Settings.UseSlowSend
            End Get
            Set(value As Boolean)
                Model.Settings.UseSlowSend = value
            End Set
        End Property
        Public Property DelayClose As Boolean
            Get
                Return Model.Settings.DelayClose
            End Get
            Set(value As Boolean)
                Model.Settings.DelayClose = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards the model's property name unchanged; view-model properties with other names are
        ''' not refreshed by it.
        ''' </summary>
        Private Sub _Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _model.PropertyChanged
            NotifyPropertyChanged(e.PropertyName)
        End Sub

    End Class

End Namespace
