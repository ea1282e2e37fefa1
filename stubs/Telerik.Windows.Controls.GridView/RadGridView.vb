' Stand-in for Telerik UI for WPF's RadGridView and GridViewDataColumn (Telerik is not served here):
' WPF's DataGrid and its columns with the Telerik properties the XAML sets and Telerik's selection event.
' Like Telerik's grid it shows no new-item row unless the XAML sets CanUserAddRows.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls

  ''' <summary>Columns are its XAML content; Items raise CollectionChanged publicly (DataItemCollection).</summary>
  <System.Windows.Markup.ContentProperty("Columns")>
  Partial Public Class RadGridView
    Inherits DataGrid

    Shared Sub New()
      CanUserAddRowsProperty.OverrideMetadata(GetType(RadGridView), New FrameworkPropertyMetadata(False))
    End Sub

    Private _Items As DataItemCollection

    Public Shadows ReadOnly Property Items As DataItemCollection
      Get
        If _Items Is Nothing Then _Items = New DataItemCollection(MyBase.Items)
        Return _Items
      End Get
    End Property

    Public Shadows Event SelectionChanged As EventHandler(Of SelectionChangeEventArgs)

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
      MyBase.OnSelectionChanged(e)
      ' Handlers get empty arguments, without the added and removed items that Telerik's event
      ' carries.
      RaiseEvent SelectionChanged(Me, New SelectionChangeEventArgs())
    End Sub

    ''' <summary>
    ''' Stored only: unlike Telerik's grid, these add no group panel, filtering, column freezing or
    ''' grouping.
    ''' </summary>
    Public Property CanUserFreezeColumns As Boolean
    Public Property CanUserGroupColumns As Boolean
    Public Property ShowGroupPanel As Boolean
    Public Property IsFilteringAllowed As Boolean
    Public Property GroupRenderMode As GroupRenderMode
    Public Property IsReadOnlyBindingEnabled As Boolean
    Public ReadOnly Property GroupDescriptors As New ObservableCollection(Of Object)

    Public Property RowIndicatorVisibility As Visibility
      Get
        Return If(HeadersVisibility.HasFlag(DataGridHeadersVisibility.Row), Visibility.Visible, Visibility.Collapsed)
      End Get
      Set(value As Visibility)
        HeadersVisibility = If(value = Visibility.Visible, DataGridHeadersVisibility.All, DataGridHeadersVisibility.Column)
      End Set
    End Property

  End Class

  Partial Public Class GridViewDataColumn
    Inherits DataGridTextColumn

    ''' <summary>
    ''' Stored only; unlike Telerik's column, the text is not aligned.
    ''' </summary>
    Public Property HeaderTextAlignment As TextAlignment
    Public Property TextAlignment As TextAlignment

    Public Property DataMemberBinding As BindingBase
      Get
        Return Binding
      End Get
      Set(value As BindingBase)
        Binding = value
      End Set
    End Property

  End Class

  Partial Public Class SelectionChangeEventArgs
    Inherits EventArgs
  End Class

  Partial Public Class GridViewCheckBoxColumn
    Inherits DataGridCheckBoxColumn
    Public Property DataMemberBinding As BindingBase
      Get
        Return Binding
      End Get
      Set(value As BindingBase)
        Binding = value
      End Set
    End Property
  End Class

End Namespace
