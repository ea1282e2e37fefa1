' Shows a modal about box whose text blocks are filled from the running application's assembly
' metadata when the window loads. The shared DisplayCommand calls ExecuteDisplay, which creates
' the dialog with the given owner, shows it modally and closes it. A WindowWatcher, created before
' InitializeComponent, records the OK click and the licence link click. The licence link is shown
' only when a License.txt file sits in the application's directory.
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common6.Metrics

Class AboutDialog
    Inherits Window

#Region "Private"
    ''' <summary>
    ''' Created in the constructor and used by both click handlers to report user actions.
    ''' </summary>
    Private ReadOnly _WindowWatcher As WindowWatcher
    Private _AdditionalLicenseTextFilename As String    'Full filename of any additional licence file
#End Region

#Region "Public"
    Public Shared Property DisplayCommand As New Prism.Commands.DelegateCommand(Of Window)(AddressOf ExecuteDisplay)
#End Region

#Region "Constructors"
    Public Sub New()
        _WindowWatcher = New WindowWatcher(Me)
        InitializeComponent()
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        _WindowWatcher.UserClickedOk()
        ' Setting DialogResult ends the modal loop, so ShowDialog in ExecuteDisplay returns True.
        Me.DialogResult = True
    End Sub
#End Region

#Region "Private and Protected Methods"
    Public Function GetInformationalVersion(ByVal myAssembly As Assembly) As String
        Return FileVersionInfo.GetVersionInfo(myAssembly.Location).ProductVersion
    End Function

    Private Sub AboutWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Set the title of the window.
        Dim ApplicationTitle As String = My.Application.Info.Title
        If ApplicationTitle <> "" Then
            ' Falls back to the assembly name without extension when the application title is
            ' empty.
            Me.Title = String.Format(My.Resources.GeneralResources.About0Text, ApplicationTitle)
        Else
            Me.Title = String.Format(My.Resources.GeneralResources.About0Text, Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName))
        End If
        ' Format the version information.
        Me.productnameTextBlock.Text = My.Application.Info.ProductName
        Dim AppFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
        Dim FileVersion As String = AppFileVersionInfo.FileVersion
        Dim InformationVersion As String = GetInformationalVersion(Application.ResourceAssembly)
        ' VB string comparison treats Nothing as empty, so a missing or empty product version
        ' falls back to the assembly version.
        If InformationVersion <= "" Then InformationVersion = My.Application.Info.Version.ToString
        versionTextBlock.Text = String.Format(My.Resources.GeneralResources.Version0V1Text, InformationVersion, FileVersion)
        ' The build part is read as year offset times 1000 plus day of year, and the private part
        ' as hours times 100 plus minutes. For example, 24123 and 1430 give 1 January 2024 plus
        ' 122 days, which is 2 May 2024 at 14:30. Build parts of 17000 or less clear the built
        ' text.
        If AppFileVersionInfo.FileBuildPart > 17000 Then
            Dim FileDay As Integer = AppFileVersionInfo.FileBuildPart
            Dim FileTime As Integer = AppFileVersionInfo.FilePrivatePart
            Try
                Dim converteddate As Date = New Date(2000 + FileDay \ 1000, 1, 1)
                converteddate = converteddate.AddDays(CDbl(FileDay Mod 1000))
                converteddate = converteddate.AddDays(-1)
                converteddate = converteddate.AddHours(CDbl(FileTime \ 100))
                converteddate = converteddate.AddMinutes(CDbl(FileTime Mod 100))
                Me.builtTextBlock.Text = String.Format(My.Resources.GeneralResources.Built0Text, converteddate.ToString)
            Catch ex As Exception
                'Can't convert it, just abort
            End Try
        Else
            Me.builtTextBlock.Text = ""
        End If

        Me.copyrightTextBlock.Text = My.Application.Info.Copyright
        Me.companyTextBlock.Text = My.Application.Info.CompanyName
        Me.descriptionTextBlock.Text = My.Application.Info.Description
        ' Kept in a field so the link handler can open the same file.
        _AdditionalLicenseTextFilename = Path.Combine(My.Application.Info.DirectoryPath, "License.txt")
        Me.AdditionaLicenseTextBlock.Visibility = If(File.Exists(_AdditionalLicenseTextFilename), Windows.Visibility.Visible, Windows.Visibility.Collapsed)
    End Sub
#End Region

#Region "Public and Friend Methods"
    Public Shared Sub ExecuteDisplay(owner As Window)
        Dim AboutWindow As New AboutDialog() With {.Owner = owner}
        AboutWindow.ShowDialog()
        ' ShowDialog has already returned here, so Close only runs after the user dismisses the
        ' dialog.
        AboutWindow.Close()
    End Sub
#End Region

    Private Sub LicenseHyperLink_Click(sender As Object, e As RoutedEventArgs) Handles LicenseHyperLink.Click
        _WindowWatcher.TrackEvent("LicenseHyperLink")
        Try
            ' Opens the file with its associated program, and any failure is ignored.
            Process.Start(_AdditionalLicenseTextFilename)
        Catch ex As Exception
        End Try
    End Sub

End Class
