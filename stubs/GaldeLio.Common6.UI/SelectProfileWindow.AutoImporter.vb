' Stand-in for GaldeLio's profile selection window: asks for a profile name, offering the profiles
' that have a local files folder.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.IO

Partial Public Class SelectProfileWindow
  Inherits Window

  Public Shared Shadows Function Show(owner As Window, locationTypes As ProfileDescription.LocationTypeFlags, filter As Object, params As SelectProfileParams) As String
    Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles")
    Dim profiles = If(Directory.Exists(folder), Directory.GetDirectories(folder).Select(AddressOf Path.GetFileName), Enumerable.Empty(Of String)())
    Dim name = PromptWindow.Ask(owner, "Select profile", "Profile:", profiles, params?.SelectedProfileName, True)
    If name > "" AndAlso params IsNot Nothing Then params.SelectedProfileName = name
    Return name
  End Function

End Class
