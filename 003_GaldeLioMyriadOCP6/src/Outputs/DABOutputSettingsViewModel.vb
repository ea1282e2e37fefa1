' Exposes a DAB output's settings to a binding UI, with most properties reading and writing
' straight through to Model.Settings. The model is held both in the base class and in this class's
' own _model field, and each forwards the model's PropertyChanged under the same name.
' AlternateStrings is a separate copy of the settings list.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

    Public Class DABOutputSettingsViewModel : Inherits OcpOutputSettingsViewModelBase

        Public Sub New(output As DABOutput)
            MyBase.New

            Model = output
        End Sub

        WithEvents _model As DABOutput
        ''' <summary>
        ''' Setting a new model rewires event forwarding and rebuilds AlternateStrings. Passing
        ''' Nothing fails when the settings list is copied, so callers must supply a real output.
        ''' </summary>
        Public Shadows Property Model As DABOutput
            Get
                Return MyBase.Model
            End Get
            Set(value As DABOutput)

                If MyBase.Model Is Nothing OrElse Not MyBase.Model.Equals(value) Then

                    ' The base model must be assigned first, because the copy below reads through
                    ' MyBase.Model.
                    MyBase.Model = value
                    Me._model = value

                    ' The new collection copies the items, so adding or removing entries here
                    ' leaves Settings.AlternateStrings itself unchanged.
                    Me.AlternateStrings = New ObservableCollection(Of String)(CType(MyBase.Model, DABOutput).Settings.AlternateStrings)

                    NotifyPropertyChanged(NameOf(Model))

                End If

            End Set
        End Property


        ''' <summary>
        ''' Like the other pass-through properties, this setter raises no notification itself; the
        ''' UI only hears of a change if the model raises PropertyChanged.
        ''' </summary>
        Public Property Host As String
            Get
                Return Model.Settings.Host
            End Get
            Set(value As String)
                Model.Settings.Host = value
            End Set
        End Property

        Public Property Port As Integer
            Get
                Return Model.Settings.Port
            End Get
            Set(value As Integer)
                Model.Settings.Port = value
            End Set
        End Property
        Public Property ServiceName As String
            Get
                Return Model.Settings.ServiceName
            End Get
            Set(value As String)
                Model.Settings.ServiceName = value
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
        Public Property UseMaxChars As Boolean
            Get
                Return Model.Settings.UseMaxChars
            End Get
            Set(value As Boolean)
                Model.Settings.UseMaxChars = value
            End Set
        End Property

        WithEvents _AlternateStrings As ObservableCollection(Of String)

        Public Property AlternateStrings As ObservableCollection(Of String)
            Get
                Return _AlternateStrings
            End Get
            Set(value As ObservableCollection(Of String))
                ' ObservableCollection does not override Equals, so this is a reference check.
                ' Assigning the field also moves the CollectionChanged handler to the new
                ' collection.
                If _AlternateStrings Is Nothing OrElse Not _AlternateStrings.Equals(value) Then
                    _AlternateStrings = value
                    NotifyPropertyChanged(NameOf(AlternateStrings))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Item additions and removals are reported as a change of the whole AlternateStrings
        ''' property, so bound views refresh.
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

        ''' <summary>
        ''' The model's property name is forwarded as is, so a binding refreshes only where a
        ''' view-model property has the same name as the model's.
        ''' </summary>
        Private Sub _model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _model.PropertyChanged
            NotifyPropertyChanged(e.PropertyName)
        End Sub
    End Class

End Namespace
