' Stand-in for GaldeLio.Common6's WaitCursor: the wait cursor while the object lives.
Imports System.Windows.Input

Namespace Global.GaldeLio.Common6
Partial Public Class WaitCursor
  Implements IDisposable

  Private ReadOnly _Previous As Cursor = Mouse.OverrideCursor
  Private _DisableCursorOverride As Boolean

  Public Sub New()
    Mouse.OverrideCursor = Cursors.Wait
  End Sub

  ''' <summary>Set True to give the normal cursor back early (e.g. before an error message).</summary>
  Public Property DisableCursorOverride As Boolean
    Get
      Return _DisableCursorOverride
    End Get
    Set(value As Boolean)
      _DisableCursorOverride = value
      Mouse.OverrideCursor = If(value, _Previous, Cursors.Wait)
    End Set
  End Property

  Public Sub Dispose() Implements IDisposable.Dispose
    Mouse.OverrideCursor = _Previous
  End Sub

End Class
End Namespace
