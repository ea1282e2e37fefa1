' Stand-in for gong-wpf-dragdrop (not served).
Imports System.Windows

''' <summary>
''' Gong's IDropInfo also has InsertIndex, DragInfo and more.
''' </summary>
Public Interface IDropInfo
  ReadOnly Property Data As Object
  ReadOnly Property TargetItem As Object
  ReadOnly Property VisualTarget As UIElement
  Property Effects As DragDropEffects
  Property NotHandled As Boolean
End Interface
