' Stand-in for GaldeLio.Common6.UI's BrowseForFolder: the Windows folder browser.
Partial Public Class BrowseForFolder
  ''' <summary>The chosen folder, "" when cancelled.</summary>
  Public Shared Function ShowDialog(owner As Object, description As String, selectedPath As String) As String
    Using dlg As New System.Windows.Forms.FolderBrowserDialog With {.Description = description, .SelectedPath = If(selectedPath, "")}
      Return If(dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK, dlg.SelectedPath, "")
    End Using
  End Function
End Class
