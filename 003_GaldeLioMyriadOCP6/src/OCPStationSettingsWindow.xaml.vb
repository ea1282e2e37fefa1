Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadOCP6.OCP

''' <summary>
''' Edits an OCP station's settings in place through OCPStationSettingsViewModel and lists its
''' outputs; OK closes with True (the caller then saves the settings), Cancel with False.
''' </summary>
Public Class OCPStationSettingsWindow

    Public Sub New(station As OCPStation, database As MyriadDatabase)
        InitializeComponent()
        Me.Database = database
        ViewModel = New OCPStationSettingsViewModel(station)
        Outputs = station.Outputs.Select(Function(o) New OcpOutputViewModel(o)).ToList
        DataContext = Me
    End Sub

    Public ReadOnly Property Database As MyriadDatabase
    Public ReadOnly Property ViewModel As OCPStationSettingsViewModel
    Public ReadOnly Property Outputs As List(Of OcpOutputViewModel)

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        DialogResult = True
    End Sub

End Class
