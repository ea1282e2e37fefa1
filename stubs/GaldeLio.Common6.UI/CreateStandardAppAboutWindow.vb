Imports System.Windows
' Stand-in for GaldeLio.Common6.UI's standard About window: a message box with the program's name and version.
Partial Public Class CreateStandardAppAboutWindow
  Public Shared ReadOnly Property DisplayCommand As New Prism.Commands.DelegateCommand(Of Object)(AddressOf Display)

  Private Shared Sub Display(owner As Object)
    Dim name = Reflection.Assembly.GetEntryAssembly()?.GetName()
    MessageBox.Show(TryCast(owner, Window), $"{GaldeLio.Localisation.General.GetApplicationTitle()}{vbLf}Version {name?.Version}", "About", MessageBoxButton.OK, MessageBoxImage.Information)
  End Sub
End Class
