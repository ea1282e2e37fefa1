Imports System.Collections.ObjectModel

''' <summary>The import events MainWindow's history grid shows, oldest first.</summary>
Public Class ImporterEvents

  Public Shared ReadOnly Property [Default] As New ImporterEvents

  Public ReadOnly Property ItemList As New ObservableCollection(Of ImporterEventItem)

  Public Sub Add(source As String, message As String)
    ' Each event is appended at the end, which keeps the list oldest first; it takes the local
    ' time, and the message is prefixed with its source, as in "Group A: Started".
    ItemList.Add(New ImporterEventItem With {.DateTimeLocal = Date.Now, .FormattedMessage = $"{source}: {message}"})
  End Sub

End Class

Public Class ImporterEventItem
  Public Property DateTimeLocal As Date
  Public Property FormattedMessage As String
End Class
