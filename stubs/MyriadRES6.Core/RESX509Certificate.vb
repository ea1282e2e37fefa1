' Stand-in for GaldeLio.MyriadRemote6.Core's RESX509Certificate: finds the server's certificate in the
' machine's certificate stores.
Imports System.Security.Cryptography.X509Certificates

Public Class RESX509Certificate

  Private Shared Function Search(storeName As StoreName, location As StoreLocation, match As Func(Of X509Certificate2, Boolean)) As X509Certificate2
    Try
      Dim store As New X509Store(storeName, location)
      store.Open(OpenFlags.ReadOnly Or OpenFlags.OpenExistingOnly)
      Try
        Return store.Certificates.Cast(Of X509Certificate2)().Where(match).OrderByDescending(Function(c) c.NotAfter).FirstOrDefault()
      Finally
        store.Close()
      End Try
    Catch ex As Exception
      Append($"Certificate store {location}\{storeName}: {ex.Message}", DebugMode.Verbose, DebugIndent.None)
      Return Nothing
    End Try
  End Function

  Public Shared Function FindByFriendlyName(storeName As StoreName, location As StoreLocation, name As String) As X509Certificate2
    Return Search(storeName, location, Function(c) String.Equals(c.FriendlyName, name, StringComparison.OrdinalIgnoreCase))
  End Function

  Public Shared Function FindBySubjectName(storeName As StoreName, location As StoreLocation, name As String) As X509Certificate2
    Return Search(storeName, location, Function(c) String.Equals(c.GetNameInfo(X509NameType.SimpleName, False), name, StringComparison.OrdinalIgnoreCase))
  End Function

End Class
