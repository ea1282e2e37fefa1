' Common base for the output settings view models. It holds the output model, implements
' INotifyPropertyChanged, and passes name, type, credentials, appended text and simple text format
' straight through to the model's settings. Changes raised by the model are re-raised from the
' view model under the same property name. Derived classes shadow Model with a typed version and
' still assign this one, so forwarding from the base field stays active.
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

    Public MustInherit Class OcpOutputSettingsViewModelBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Protected Friend lets derived view models and other code in this assembly raise
        ''' notifications for any property name.
        ''' </summary>
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Protected Friend Sub New()

        End Sub

        WithEvents _Model As OcpOutputBase
        ''' <summary>
        ''' Equals decides whether a new model counts as a change. Assigning the WithEvents field
        ''' moves the PropertyChanged subscription to the new model, so the old one stops being
        ''' forwarded.
        ''' </summary>
        Protected Property Model As OcpOutputBase
            Get
                Return _Model
            End Get
            Set(value As OcpOutputBase)
                If _Model Is Nothing OrElse Not _Model.Equals(value) Then
                    _Model = value
                    NotifyPropertyChanged(NameOf(Model))
                End If
            End Set
        End Property

        Private _IsFullyEditable As Boolean
        ''' <summary>
        ''' Raises a notification only when the flag actually changes; repeating the same value
        ''' raises nothing.
        ''' </summary>
        Public Property IsFullyEditable As Boolean
            Get
                Return _IsFullyEditable
            End Get
            Set(value As Boolean)
                If Not _IsFullyEditable.Equals(value) Then
                    _IsFullyEditable = value
                    NotifyPropertyChanged(NameOf(IsFullyEditable))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every accessor from here down dereferences _Model, so reading one before a model is set
        ''' throws a NullReferenceException.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return _Model.Settings.Name
            End Get
        End Property

        Public ReadOnly Property OutputType As MyriadDatabaseCore6.OCP.OutputTypeEnum
            Get
                Return _Model.OutputType
            End Get
        End Property

        Public Property AppendText As String
            Get
                Return _Model.Settings.AppendText
            End Get
            Set(value As String)
                _Model.Settings.AppendText = value
            End Set
        End Property

        Public Property RequireCredentials As Boolean
            Get
                Return _Model.Settings.RequireCredentials
            End Get
            Set(value As Boolean)
                _Model.Settings.RequireCredentials = value
            End Set
        End Property

        Public Property Username As String
            Get
                Return _Model.Settings.Username
            End Get
            Set(value As String)
                _Model.Settings.Username = value
            End Set
        End Property

        Public Property Password As String
            Get
                Return _Model.Settings.Password
            End Get
            Set(value As String)
                _Model.Settings.Password = value
            End Set
        End Property

        Public Property SimpleTextFormat As String
            Get
                Return _Model.Settings.SimpleTextFormat
            End Get
            Set(value As String)
                _Model.Settings.SimpleTextFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Re-raises the model's notification under the same name, so bindings on same-named
        ''' view-model properties refresh.
        ''' </summary>
        Private Sub _Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Model.PropertyChanged
            NotifyPropertyChanged(e.PropertyName)
        End Sub

    End Class

End Namespace
