' Stand-in for GaldeLio.MyriadDatabaseCore6's BulkPreviewCreator (the GaldeLio library can't be had):
' for each media item of the range that has an audio file, writes its preview (pre-seeded audio cache
' file, a copy of the audio) to the database's Previews folder unless it is already up to date.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.Connections.Responses

Namespace Media.Previews

  Partial Public Class BulkPreviewCreator

    Partial Public Class CreatePreviewFilesParams
      Public Property StartID As Integer
      Public Property EndID As Integer
      Public Property WC As Object
    End Class

    Partial Public Class CreatePreviewFilesResult
      Public Property FilesCreated As Integer
      Public Property FilesUpToDate As Integer
    End Class

    Public Property CurrentProgress As ProgressItem
    Public Property OverallProgress As ProgressItem
    Public Property StopRequested As Boolean

    Public Function CreatePreviewFilesAsync(db As MyriadDatabase, params As CreatePreviewFilesParams) As Task(Of ObjectResult(Of CreatePreviewFilesResult))
      Dim result As New CreatePreviewFilesResult
      If db Is Nothing OrElse Not db.IsOpen Then Return Task.FromResult(New ObjectResult(Of CreatePreviewFilesResult)(result) With {.FailMessage = "There is no database open."})
      Dim previews = IO.Path.Combine(db.DatabaseFolder, "Previews")
      IO.Directory.CreateDirectory(previews)
      OverallProgress.Maximum = Math.Max(1, params.EndID - params.StartID + 1)
      For id = params.StartID To params.EndID
        If StopRequested Then Exit For
        OverallProgress.Value = id - params.StartID
        CurrentProgress.Text = id.ToString()
        Dim media = db.GetMediaFilePath(id)
        If media Is Nothing Then Continue For
        Dim preview = IO.Path.Combine(previews, IO.Path.GetFileName(media))
        If IO.File.Exists(preview) AndAlso IO.File.GetLastWriteTimeUtc(preview) >= IO.File.GetLastWriteTimeUtc(media) Then
          result.FilesUpToDate += 1
        Else
          IO.File.Copy(media, preview, True)
          result.FilesCreated += 1
        End If
      Next
      OverallProgress.Value = OverallProgress.Maximum
      Return Task.FromResult(New ObjectResult(Of CreatePreviewFilesResult) With {.Result = result})
    End Function

  End Class

End Namespace
