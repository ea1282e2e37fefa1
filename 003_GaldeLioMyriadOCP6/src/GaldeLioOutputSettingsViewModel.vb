' Wraps a GaldeLioOutput so a settings editor can bind to it. The constructor stores the output as
' Model, then decides once whether the output may be fully edited. The Model setter keeps the base
' class and a local WithEvents field on the same object, so every PropertyChanged from the model
' is raised again under the same name. The remaining properties read and write the model's
' Settings object directly.
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Public Class GaldeLioOutputSettingsViewModel
    Inherits GaldeLio.MyriadOCP6.Outputs.OcpOutputSettingsViewModelBase

    Public Sub New(output As GaldeLioOutput)
        Model = output
        ' IsFullyEditable is true only when OcpShared.IsOutputAllowed returns Allowed. It is
        ' worked out once here, so later changes to the station's mode or outputs summary do not
        ' update it.
        IsFullyEditable = OcpShared.IsOutputAllowed(output.Station.IsProMode, output.Station.GetOutputsSummary, output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference) = OutputIsAllowedResultEnum.Allowed
    End Sub

    Public Overloads Property Model As GaldeLioOutput
        Get
            Return MyBase.Model
        End Get
        Set
            ' Nothing is done when the same model object is assigned again, so no duplicate Model
            ' notification is raised.
            If Model Is Nothing OrElse Not _Model.Equals(Value) Then
                MyBase.Model = Value
                ' Assigning the WithEvents field unhooks _Model_PropertyChanged from the previous
                ' model and hooks it to the new one.
                Me._Model = Value
                NotifyPropertyChanged("Model")
            End If
        End Set
    End Property

    Private WithEvents _Model As GaldeLioOutput

    ''' <summary>
    ''' Property names are passed through unchanged, so a binding to a same-named property on this
    ''' view model refreshes whenever the model reports that name.
    ''' </summary>
    Private Sub _Model_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Model.PropertyChanged
        NotifyPropertyChanged(e.PropertyName)
    End Sub

    Public Shadows ReadOnly Property BRStationName As String
        Get
            Return Model.Settings.BRStationName
        End Get
    End Property

    Public ReadOnly Property IsProMode As Boolean
        Get
            Return Model.Station.IsProMode
        End Get
    End Property

#Region "new"

    ''' <summary>
    ''' These setters write straight into Model.Settings and raise no notification of their own.
    ''' </summary>
    Public Shadows Property Method As Outputs.HttpRequestTypeEnum
        Get
            Return Model.Settings.Method
        End Get
        Set
            Model.Settings.Method = Value
        End Set
    End Property

    Public Shadows Property Protocol As Outputs.HttpProtocolEnum
        Get
            Return Model.Settings.Protocol
        End Get
        Set
            Model.Settings.Protocol = Value
        End Set
    End Property


    Public Shadows Property Host As String
        Get
            Return Model.Settings.Host
        End Get
        Set
            Model.Settings.Host = Value
        End Set
    End Property

    Public Shadows Property Port As Integer
        Get
            Return Model.Settings.Port
        End Get
        Set
            Model.Settings.Port = Value
        End Set
    End Property


    Public Shadows Property APIKey As String
        Get
            Return Model.Settings.APIKey
        End Get
        Set
            Model.Settings.APIKey = Value
        End Set
    End Property


    Public Shadows Property Url As String
        Get
            Return Model.Settings.Url
        End Get
        Set
            Model.Settings.Url = Value
        End Set
    End Property


    ''' <summary>
    ''' The value is computed by the settings object. Setting Host, Port or Url here raises no
    ''' change notice for it.
    ''' </summary>
    Public Shadows ReadOnly Property FullOutputUrl As String
        Get
            Return Model.Settings.FullOutputUrl
        End Get
    End Property

#End Region

End Class
