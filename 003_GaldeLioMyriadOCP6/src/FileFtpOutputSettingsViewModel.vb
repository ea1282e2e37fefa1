' Wraps one FileFtpOutput as an output-settings view model, exposing its Settings fields as flat
' bindable properties. The model is kept both in the base class and in a WithEvents field, and
' each PropertyChanged the model raises is re-raised here under the same name. The pass-through
' setters write to Model.Settings and raise nothing themselves, so bindings refresh only through
' that relay or a change of Model.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6.Outputs

Public Class FileFtpOutputSettingsViewModel
    Inherits OcpOutputSettingsViewModelBase

    ''' <summary>
    ''' Goes through the Model setter so that the base value, the event hook and the notification
    ''' are all set up together.
    ''' </summary>
    Sub New(ByVal output As FileFtpOutput)
        Model = output
    End Sub

    ''' <summary>
    ''' WithEvents field: each assignment unhooks the old instance and hooks the new one, which
    ''' drives _model_PropertyChanged.
    ''' </summary>
    Private WithEvents _model As FileFtpOutput

    ''' <summary>
    ''' Shadows the base Model with the concrete type; the getter casts the base value, so it throws
    ''' if the base holds another output type.
    ''' </summary>
    Public Shadows Property Model As FileFtpOutput
        Get
            Return CType(MyBase.Model, FileFtpOutput)
        End Get
        Set(value As FileFtpOutput)
            ' When the base Model is Nothing, any value is taken; otherwise only one that is not
            ' Equals to it. Both stores change together, so the relay always follows the current
            ' model.
            If MyBase.Model Is Nothing OrElse Not MyBase.Model.Equals(value) Then
                MyBase.Model = value
                _model = value
                Me.NotifyPropertyChanged("Model")
            End If
        End Set
    End Property



    ''' <summary>
    ''' The pass-through properties from here on assume Model and Model.Settings are set; if either
    ''' is Nothing, reading or writing throws NullReferenceException.
    ''' </summary>
    Public Property TextEncoding As FileFtpOutputSettings.TextEncodingEnum
        Get
            Return Model.Settings.TextEncoding
        End Get
        Set(value As FileFtpOutputSettings.TextEncodingEnum)
            Model.Settings.TextEncoding = value
        End Set
    End Property

    Public Property FtpProtocol As FileFtpOutputSettings.FtpProtocolEnum
        Get
            Return Model.Settings.FtpProtocol
        End Get
        Set(value As FileFtpOutputSettings.FtpProtocolEnum)
            Model.Settings.FtpProtocol = value
        End Set
    End Property

    Public Property PublishToFtp As Boolean
        Get
            Return Model.Settings.PublishToFtp
        End Get
        Set(value As Boolean)
            Model.Settings.PublishToFtp = value
        End Set
    End Property

    Public Property FtpServer As String
        Get
            Return Model.Settings.FtpServer
        End Get
        Set(value As String)
            Model.Settings.FtpServer = value
        End Set
    End Property

    Public Property FtpPort As Integer
        Get
            Return Model.Settings.FtpPort
        End Get
        Set(value As Integer)
            Model.Settings.FtpPort = value
        End Set
    End Property

    Public Property UsePassiveMode As Boolean
        Get
            Return Model.Settings.UsePassiveMode
        End Get
        Set(value As Boolean)
            Model.Settings.UsePassiveMode = value
        End Set
    End Property

    Public Property UseProxyServer As Boolean
        Get
            Return Model.Settings.UseProxyServer
        End Get
        Set(value As Boolean)
            Model.Settings.UseProxyServer = value
        End Set
    End Property

    Public Property ProxyServer As String
        Get
            Return Model.Settings.ProxyServer
        End Get
        Set(value As String)
            Model.Settings.ProxyServer = value
        End Set
    End Property

    Public Property ProxyPort As Integer
        Get
            Return Model.Settings.ProxyPort
        End Get
        Set(value As Integer)
            Model.Settings.ProxyPort = value
        End Set
    End Property

    Public Property CopyAdditionalFiles As Boolean
        Get
            Return Model.Settings.CopyAdditionalFiles
        End Get
        Set(value As Boolean)
            Model.Settings.CopyAdditionalFiles = value
        End Set
    End Property

    Public Property OverwriteFiles As Boolean
        Get
            Return Model.Settings.OverwriteFiles
        End Get
        Set(value As Boolean)
            Model.Settings.OverwriteFiles = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the live collection, so adding or removing items edits the model's settings
    ''' directly.
    ''' </summary>
    Public Property Files As ObservableCollection(Of FileFtpFileSettings)
        Get
            Return Model.Settings.Files
        End Get
        Set(value As ObservableCollection(Of FileFtpFileSettings))
            Model.Settings.Files = value
        End Set
    End Property

    Private Sub _model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _model.PropertyChanged
        ' Names pass through unchanged: a binding to FtpServer refreshes only when the model
        ' raises a change named FtpServer.
        NotifyPropertyChanged(e.PropertyName)
    End Sub
End Class
