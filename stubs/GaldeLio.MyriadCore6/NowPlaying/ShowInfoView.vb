' Stand-in for GaldeLio.MyriadCore6's show information editor (Myriad playout core): edits the
' title, presenter and description of the ShowInformation it is given.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace NowPlaying

  Public Class ShowInfoView
    Inherits UserControl

    Public Shared ReadOnly ShowInformationProperty As DependencyProperty = DependencyProperty.Register(NameOf(ShowInformation), GetType(ShowInformation), GetType(ShowInfoView),
      New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, ShowInfoView).Editor.DataContext = e.NewValue))

    Public Property ShowInformation As ShowInformation
      Get
        Return CType(GetValue(ShowInformationProperty), ShowInformation)
      End Get
      Set(value As ShowInformation)
        SetValue(ShowInformationProperty, value)
      End Set
    End Property

    Private ReadOnly Editor As New StackPanel

    Public Sub New()
      For Each field In {"Title", "Presenter", "Description"}
        Editor.Children.Add(New Label With {.Content = field})
        Dim box As New TextBox With {.Margin = New Thickness(2)}
        box.SetBinding(TextBox.TextProperty, New Binding(field) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Editor.Children.Add(box)
      Next
      Content = Editor
    End Sub

  End Class

End Namespace
