' Stand-in for GaldeLio.Common6.UI's profile picker: lists the profile folders and lets the user pick
' one or name a new one.

Partial Public Class SelectProfileWindow
  ''' <summary>The chosen profile's name (also put into params.SelectedProfileName), "" when cancelled.</summary>
  Public Shared Function Show(owner As Window, locations As ProfileDescription.LocationTypeFlags, filter As Object, params As SelectProfileParams) As String
    Dim names = If(IO.Directory.Exists(Profiles.ProfilesRoot), IO.Directory.GetDirectories(Profiles.ProfilesRoot).Select(Function(d) IO.Path.GetFileName(d)), Enumerable.Empty(Of String)())
    Dim name = DialogBuilder.PickName(owner, "Select profile", names, params?.SelectedProfileName, True)
    If name <> "" AndAlso params IsNot Nothing Then params.SelectedProfileName = name
    Return name
  End Function
End Class
