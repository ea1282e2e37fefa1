' Stand-in for GaldeLio.Directory6.UI's user management window: lists the directory's contacts.
Imports System.Windows.Controls

Namespace ContactCollectionUi
  Partial Public Class ContactCollectionWindow
    Inherits Window
    Public Sub New(db As DirectoryDatabase)
      Title = "User management"
      Width = 400
      Height = 400
      Content = New ListBox With {.ItemsSource = If(db?.Contacts, New List(Of Contact)), .DisplayMemberPath = NameOf(Contact.LoginName)}
    End Sub
  End Class
End Namespace
