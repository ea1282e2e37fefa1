' Stand-in for GaldeLio.Directory6's DirectoryDatabase (the directory / sign-in server can't be had): a
' local directory held in memory that signs in the current OS user; MFA is off, there are no OTP keys,
' and events (application loaded, sign-in, sign-out) are kept in its history.
Imports GaldeLio.Common6

Partial Public Class DirectoryDatabase

  Public Sub New(product As ProductInfo)
    Me.Product = product
  End Sub

  ''' <summary>The directory opened last (the process's connection to the directory).</summary>
  Public Shared Property Current As DirectoryDatabase

  Public ReadOnly Property Product As ProductInfo
  Public Property ProfileName As String
  Public Property SqlConnectionSettings As SqlConnectionSettings
  Public Property DatabaseName As String = "MyriadDirectory"
  Public ReadOnly Property DirectorySettings As New DirectorySettingsClass
  Public Property CurrentUser As Contact
  Public ReadOnly Property IsOpen As Boolean
  Public ReadOnly Property Contacts As New List(Of Contact)
  Public ReadOnly Property History As New List(Of String)

  Private Sub AddHistory(text As String)
    History.Add($"{Date.Now:g}  {text}")
    Append($"Directory: {text}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  Public Sub LoadProfile(profileName As String, silentMode As Boolean)
    Me.ProfileName = profileName
  End Sub

  Public Function OpenDefaultDatabaseAsync(createIfMissing As Boolean, silentMode As Boolean) As Task(Of Boolean)
    _IsOpen = True
    Current = Me
    AddHistory($"Directory {DatabaseName} opened by {Product?.ApplicationName}")
    Return Task.FromResult(True)
  End Function

  Public Function ReadNumberLoginEnabledContactsAsync(includeSystem As Boolean, silentMode As Boolean) As Task(Of Integer)
    Return Task.FromResult(Contacts.Where(Function(c) c.IsLoginEnabled AndAlso (includeSystem OrElse Not c.IsSystemAccount)).Count)
  End Function

  ''' <summary>Adds a login-enabled contact for the OS user (the one this directory signs in).</summary>
  Public Function CreateContactForWindowsLoginAsync(silentMode As Boolean) As Task(Of Boolean)
    Contacts.Add(New Contact With {.Reference = Contacts.Count + 1, .LoginName = Environment.UserName, .DisplayName = Environment.UserName, .IsLoginEnabled = True})
    AddHistory($"Contact created for Windows login {Environment.UserName}")
    Return Task.FromResult(True)
  End Function

  Public Function LogApplicationLoadedAsync(info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, silentMode As Boolean) As Task
    AddHistory($"{info.Title} {info.Version} loaded on {Environment.MachineName}")
    Return Task.CompletedTask
  End Function

  ''' <summary>Signs in the OS user's contact (created when missing); False when the directory isn't open.</summary>
  Public Async Function SignInWindowsUserAsync() As Task(Of Boolean)
    If Not IsOpen Then Return False
    Dim c = Contacts.FirstOrDefault(Function(x) String.Equals(x.LoginName, Environment.UserName, StringComparison.OrdinalIgnoreCase))
    If c Is Nothing Then
      Await CreateContactForWindowsLoginAsync(True)
      c = Contacts.Last()
    End If
    CurrentUser = c
    AddHistory($"{c.LoginName} signed in")
    Return True
  End Function

  Public Function ReadUserOTPKeyAsync(reference As Integer) As Task(Of String)
    Return Task.FromResult("")
  End Function

  Public Function AddEventAsync(item As EventItem) As Task
    AddHistory($"Event (contact {item.ContactReference}): {item.Description}")
    Return Task.CompletedTask
  End Function

  Public Function CloseDatabaseAsync(silentMode As Boolean) As Task
    _IsOpen = False
    CurrentUser = Nothing
    Return Task.CompletedTask
  End Function

  Public Function LogoutAsync() As Task
    If CurrentUser IsNot Nothing Then AddHistory($"{CurrentUser.LoginName} signed out")
    CurrentUser = Nothing
    Return Task.CompletedTask
  End Function

End Class
