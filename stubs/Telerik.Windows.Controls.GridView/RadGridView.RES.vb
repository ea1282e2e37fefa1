' Stand-in for Telerik's RadGridView (Telerik is not served here): the WPF DataGrid, whose Items raise
' CollectionChanged publicly.
Imports System.Collections.Specialized
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls
  ''' <summary>Columns are its XAML content (Items is the CollectionChanged wrapper below).</summary>
  <ContentProperty("Columns")>
  Partial Public Class RadGridView
    Inherits System.Windows.Controls.DataGrid

    Private _Items As DataItemCollection

    Public Shadows ReadOnly Property Items As DataItemCollection
      Get
        If _Items Is Nothing Then _Items = New DataItemCollection(MyBase.Items)
        Return _Items
      End Get
    End Property

  End Class
End Namespace
