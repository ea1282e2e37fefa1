''' <summary>
''' Creates a directory and returns True when the folder exists at the end. Each step is traced
''' through the EnterMethod and ExitMethod helpers. An existence check runs first, so a folder that
''' already exists returns at once. The check and the creation each have their own Try, so the error
''' report names the step that failed.
''' </summary>
Public Class SharedMethods


  Public Shared Function CreateDirectory(directory As String, Optional silentMode As Boolean = False) As Boolean
    EnterMethod($"Directory='{directory}',SilentMode={silentMode.ToString}")
    'Get rid of any trailing \
    If directory.EndsWith("\") Then directory = directory.Substring(0, directory.Length - 1)
    ' A path of just "\" trims to empty and returns here.
    If directory = "" Then
      ExitMethod("No Directory specified (post removal of any trailing \)")
      Return False
    End If
    Try
      If IO.Directory.Exists(directory) Then
        ExitMethod("Directory already exists")
        Return True
      End If
    Catch ex As Exception
      ReportError($"checking to see if the folder '{directory}' exists", ex, silentMode, False)
      ExitMethod()
      Return False
    End Try
    Try
      Append("Need to create folder", DebugMode.Full, DebugIndent.None)
      If IO.Directory.CreateDirectory(directory) Is Nothing Then
        ExitMethod("Really not sure what happened then, somehow a nothing was returned from CreateDirectory")
        Return False
      End If
      ExitMethod("Success")
      Return True
    Catch ex As Exception
      ReportError($"creating the folder '{directory}'", ex, silentMode, False)
      ExitMethod()
      Return False
    End Try
  End Function


End Class
