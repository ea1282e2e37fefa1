Imports System.IO
Imports Xunit

''' <summary>
''' Checks that SharedMethods.CreateDirectory creates missing parent folders, and that it returns
''' False instead of throwing when a file blocks the path.
''' </summary>
Public Class SharedMethodsTests

  <Fact>
  Public Sub CreateDirectory_MakesNestedFolder_AndRefusesAFileInTheWay()
    ' A GUID-named root keeps test runs apart, and Finally deletes it recursively.
    Dim root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Try
      Dim nested = Path.Combine(root, "a", "b")
      Assert.True(SharedMethods.CreateDirectory(nested, True))
      Assert.True(Directory.Exists(nested))
      Dim blocker = Path.Combine(root, "file")
      File.WriteAllText(blocker, "x")
      Assert.False(SharedMethods.CreateDirectory(Path.Combine(blocker, "sub"), True))
    Finally
      Directory.Delete(root, True)
    End Try
  End Sub

End Class
