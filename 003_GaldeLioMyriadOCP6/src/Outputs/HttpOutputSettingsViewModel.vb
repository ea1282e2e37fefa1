' Exposes an HTTP output's request settings to a binding UI, reading and writing through to
' Model.Settings. It decides once, at construction, whether the output may be fully edited. Model
' changes are forwarded under the model's own property names. AlternateStrings holds a separate
' copy of the settings list, whose item changes are reported as a change of the whole property.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

    Public Class HttpOutputSettingsViewModel : Inherits OcpOutputSettingsViewModelBase

        Public Sub New(output As HttpOutput)
            MyBase.New

            Model = output

            ' Editability is computed only here, from the station's pro mode, the summary of its
            ' existing outputs and this output's type fields. Replacing Model later does not
            ' recompute it, and output.Station must already be set because it is read here.
            Me.IsFullyEditable = OcpShared.IsOutputAllowed(output.Station.IsProMode, output.Station.GetOutputsSummary(), output.OutputType, output.Settings.BaseOutputType, output.Settings.OutputTypeReference) = OutputIsAllowedResultEnum.Allowed

        End Sub

        WithEvents _Model As HttpOutput
        ''' <summary>
        ''' Set True only while the Model setter swaps models and copies the alternate strings.
        ''' </summary>
        Private _LoadingModel As Boolean

        Public Shadows Property Model As HttpOutput
            Get
                Return MyBase.Model
            End Get
            Set(value As HttpOutput)
                ' Me.Model reads the base model, while Equals is called on this class's own field.
                ' Both are assigned together below, so they hold the same instance.
                If Me.Model Is Nothing OrElse Not Me._Model.Equals(value) Then

                    _LoadingModel = True

                    MyBase.Model = value
                    Me._Model = value

                    With CType(MyBase.Model, HttpOutput)
                        ' Copying the items means later edits to AlternateStrings do not reach
                        ' Settings.AlternateStrings.
                        Me.AlternateStrings = New ObservableCollection(Of String)(.Settings.AlternateStrings)
                    End With

                    _LoadingModel = False

                    NotifyPropertyChanged(NameOf(Model))

                End If

            End Set
        End Property

        ''' <summary>
        ''' Read from the station on every access, with no notification of its own.
        ''' </summary>
        Public ReadOnly Property IsProMode As Boolean
            Get
                Return Model.Station.IsProMode
            End Get
        End Property

        Public Property Method As HttpOutputSettings.HttpRequestTypeEnum
            Get
                Return Model.Settings.Method
            End Get
            Set(value As HttpOutputSettings.HttpRequestTypeEnum)
                Model.Settings.Method = value
            End Set
        End Property

        Public Property Protocol As HttpOutputSettings.HttpProtocolEnum
            Get
                Return Model.Settings.Protocol
            End Get
            Set(value As HttpOutputSettings.HttpProtocolEnum)
                Model.Settings.Protocol = value
            End Set
        End Property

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

        Public Property Url As String
            Get
                Return Model.Settings.Url
            End Get
            Set(value As String)
                Model.Settings.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Computed by the settings object; the UI sees a new value only when the model raises
        ''' PropertyChanged with this name.
        ''' </summary>
        Public ReadOnly Property FullOutputUrl As String
            Get
                Return Model.Settings.FullOutputUrl
            End Get
        End Property

        WithEvents _AlternateStrings As ObservableCollection(Of String)

        Public Property AlternateStrings As ObservableCollection(Of String)
            Get
                Return _AlternateStrings
            End Get
            Set(value As ObservableCollection(Of String))
                ' ObservableCollection uses reference equality here, so reassigning the same
                ' instance raises nothing. Assigning the WithEvents field moves the
                ' CollectionChanged subscription to the new collection.
                If _AlternateStrings Is Nothing OrElse Not _AlternateStrings.Equals(value) Then
                    _AlternateStrings = value
                    NotifyPropertyChanged(NameOf(AlternateStrings))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Any add, remove or replace inside the collection is reported as a change of the whole
        ''' property.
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
        ''' The name is passed through unchanged, so only view-model properties named like the
        ''' model's properties get refreshed this way.
        ''' </summary>
        Private Sub _Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Model.PropertyChanged
            NotifyPropertyChanged(e.PropertyName)
        End Sub
    End Class

End Namespace
