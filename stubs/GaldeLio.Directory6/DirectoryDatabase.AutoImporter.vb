' Stand-in for GaldeLio's directory (sign-in) database: no directory server can be had here, so the
' current operating-system user is signed in and audit events go to the debug log.
Imports GaldeLio.Common6

Partial Public Class DirectoryDatabase

  Public Property ProductInfo As ProductInfo
  Public Property ProfileName As String
  Public Property SqlConnectionSettings As SqlConnectionSettings
  Public Property DatabaseName As String = "Directory"
  Public Property CurrentUser As DirectoryUser

  Public Sub New(productInfo As ProductInfo)
    Me.ProductInfo = productInfo
  End Sub

  Public Sub LoadProfile(profileName As String, silent As Boolean)
    Me.ProfileName = profileName
  End Sub

  Public Function OpenDefaultDatabaseAsync(autoLogin As Boolean, silent As Boolean) As Task(Of Boolean)
    CurrentUser = New DirectoryUser With {.Reference = 1, .Name = Environment.UserName}
    Return Task.FromResult(True)
  End Function

  Public Function LogApplicationLoadedAsync(info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, isLocal As Boolean) As Task
    Append($"Directory: {info.ProductName} {info.Version} loaded by {CurrentUser?.Name}")
    Return Task.CompletedTask
  End Function

  Public Function AddEventAsync(item As EventItem) As Task
    Append($"Directory event (contact {item.ContactReference}): {item.Description}")
    Return Task.CompletedTask
  End Function

  Public Function CloseDatabaseAsync(silent As Boolean) As Task
    CurrentUser = Nothing
    Return Task.CompletedTask
  End Function

End Class
