' Exposes a DABifyOutput to a settings editor. The constructor sets Model, which hooks the model's
' PropertyChanged so each name is raised again here, and then decides once whether the output is
' fully editable. NetworkAddress and StationId read and write Model.Settings directly and raise
' nothing themselves.
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

Public Class DABifyOutputSettingsViewModel : Inherits OcpOutputSettingsViewModelBase

    Public Sub New(output As DABifyOutput)
        Model = output
        ' The result is true only for Allowed and is not recalculated later.
        IsFullyEditable = OcpShared.IsOutputAllowed(output.Station.IsProMode, output.Station.GetOutputsSummary, output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference) = OutputIsAllowedResultEnum.Allowed

    End Sub

    Public Overloads Property Model() As DABifyOutput
        Get
            Return MyBase.Model
        End Get
        Set(Value As DABifyOutput)
            ' Reassigning the same model object changes nothing. A new object is stored in both
            ' the base class and the WithEvents field, which moves the handler below to it.
            If Model Is Nothing OrElse Not _Model.Equals(Value) Then
                MyBase.Model = Value
                Me._Model = Value
                NotifyPropertyChanged("Model")
            End If
        End Set
    End Property

    Property NetworkAddress As String
        Get
            Return Model.Settings.NetworkAddress
        End Get
        Set
            Model.Settings.NetworkAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the StationId held in the output's settings, set independently of the station
    ''' object.
    ''' </summary>
    Property StationId As String
        Get
            Return Model.Settings.StationId
        End Get
        Set
            Model.Settings.StationId = Value
        End Set
    End Property

    Private WithEvents _Model As DABifyOutput

    ''' <summary>
    ''' This forwards each model PropertyChanged under the same property name.
    ''' </summary>
    Private Sub _Model_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Model.PropertyChanged
        NotifyPropertyChanged(e.PropertyName)
    End Sub

End Class

End Namespace
