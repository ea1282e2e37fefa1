' Stand-in for GaldeLio.MyriadNewsDatabaseCore6's news category icon export (the news databases can't
' be had): the icons folder is made, and as there is no news database there are no category icons to
' write into it.
Imports GaldeLio.Common6

Namespace LegacyMyriad4
  Partial Public Class MyriadNewsDatabase4
    Public Shared Function CopyNewsCategoryIconsTo(folder As String) As Task
      Return NewsIcons.ExportNoIcons(folder, "Myriad 4 news")
    End Function
  End Class
End Namespace

Namespace Database
  Partial Public Class NewsDatabase
    Public Shared Function ExportNewsCategoryIconsToFolder(folder As String) As Task
      Return NewsIcons.ExportNoIcons(folder, "news")
    End Function
  End Class
End Namespace

Friend Module NewsIcons
  Friend Function ExportNoIcons(folder As String, source As String) As Task
    Try
      IO.Directory.CreateDirectory(folder)
      Append($"No {source} database: no category icons exported to {folder}", DebugMode.Verbose, DebugIndent.None)
    Catch ex As Exception
      ReportError($"Exporting {source} category icons", ex, True)
    End Try
    Return Task.CompletedTask
  End Function
End Module
