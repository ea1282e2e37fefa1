' Lets the user compose an OCP format script in a dialog window, with a live preview rendered for
' the station passed to the constructor. A tree built from OcpTagDecoder's tag list feeds AddTag,
' which fills the tag's "###" placeholder from the item combo box and writes the tag into
' ScriptTextbox at the caret. Any change to the script text, ItemType or SelectedStation leads to
' UpdatePreview, which writes PreviewText. While UseSmartEdit is on, the key and mouse handlers
' treat each "<...>" span as one unit for selecting and deleting. The OK and Cancel buttons set
' DialogResult.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports GaldeLio.Common6.UI.EnumerationExtension
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadOCP6.OCP
Imports Telerik.Windows.Controls

Public Class FormatCreatorWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Callers pass the property name as a literal string, so it must match the property's name
    ''' exactly for bindings to refresh.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Created as an initializer, so CanAddTag can be queried before the tree view exists.
    ''' </summary>
    Public ReadOnly Property AddTagCommand As New Prism.Commands.DelegateCommand(AddressOf AddTag, AddressOf CanAddTag)

    ''' <summary>
    ''' Reads ItemCombobox.SelectedIndex rather than the ItemType property, and compares it with the
    ''' enum's integer values plus 3. For a tag containing "_SPECIAL_", the placeholder is left
    ''' alone only when that text appears after the first character, since IndexOf returns -1 or 0
    ''' for the other cases. The tag replaces any selected text and the caret ends just after it.
    ''' For example, "ab|cd" with the caret at 2 and tag "&lt;X&gt;" becomes "ab&lt;X&gt;cd" with
    ''' the caret at 5. Setting Text also raises TextChanged, which refreshes the preview.
    ''' </summary>
    Private Sub AddTag()
        Dim item = TryCast(TagsTreeview.SelectedItem, RadTreeViewItem)
        If item IsNot Nothing Then
            Dim tag = CStr(item.Tag)
            If String.IsNullOrWhiteSpace(tag) = False Then
                If (tag.IndexOf("_SPECIAL_") <= 0) Then
                    Select Case ItemCombobox.SelectedIndex
                        Case ItemTypeEnum.Current
                            tag = tag.Replace("###", "NOW")
                        Case ItemTypeEnum.Previous
                            tag = tag.Replace("###", "PREVIOUS")
                        Case ItemTypeEnum.Next
                            tag = tag.Replace("###", "NEXT")
                        Case 3
                            tag = tag.Replace("###", "COMING")
                        Case Else
                    End Select
                End If
                Dim selection = ScriptTextbox.SelectionStart
                ScriptTextbox.Text = ScriptTextbox.Text.Substring(0, ScriptTextbox.SelectionStart) & tag & ScriptTextbox.Text.Substring(ScriptTextbox.SelectionStart + ScriptTextbox.SelectionLength)
                ScriptTextbox.SelectionStart = selection + tag.Length
                ScriptTextbox.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Group nodes are built with a Nothing tag in ListTags, so only leaf tags enable the command.
    ''' The null-conditional returns False while TagsTreeview is still Nothing.
    ''' </summary>
    Private Function CanAddTag() As Boolean
        Dim result = False
        If TagsTreeview?.SelectedItem IsNot Nothing Then
            result = String.IsNullOrWhiteSpace(DirectCast(TagsTreeview.SelectedItem, RadTreeViewItem).Tag) = False
        End If
        Return result
    End Function

    Public Sub New(station As OCPStation)
        InitializeComponent()
        ' Must follow InitializeComponent, because the setter calls UpdatePreview, which reads
        ' ScriptTextbox.Text.
        SelectedStation = station
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' OnSourceInitialized runs once the window's native handle exists, and the background hook
        ' is only attached under the dark theme.
        If Common6.UI.TelerikMethods.Current.IsDarkTheme = True Then Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
    End Sub

    Private Sub FormatCreatorWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        HelperWpf.SetFrameworkElementCulture(Me)
        ListTags()
        ' _ItemType starts at -1, so this assignment always counts as a change: it raises the
        ' notification and runs UpdatePreview once.
        ItemType = ItemTypeEnum.Current
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' The sentinel -1 matches no enum member.
    ''' </summary>
    Private _ItemType As ItemTypeEnum = -1
    Public Property ItemType As ItemTypeEnum
        Get
            Return _ItemType
        End Get
        Set(ByVal value As ItemTypeEnum)
            If _ItemType.Equals(value) = False Then
                _ItemType = value
                NotifyPropertyChanged("ItemType")
                UpdatePreview()
            End If
        End Set
    End Property
    Public ReadOnly Property ItemTypes As List(Of EnumerationMember)
        Get
            ' A new list is built on every read. Enum.GetValues returns the members in value
            ' order: Current, Previous, Next.
            Return [Enum].GetValues(GetType(ItemTypeEnum)).Cast(Of Object)().Select(Function(item) CType(item, ItemTypeEnum)).Select(Function(item) New EnumerationMember(item)).ToList()
        End Get
    End Property

    Private _FormatText As String
    Public Property FormatText As String
        Get
            Return _FormatText
        End Get
        Set(ByVal value As String)
            ' A field that is still Nothing always counts as changed, so the first assignment
            ' raises the notification even when the value is Nothing.
            If _FormatText Is Nothing OrElse _FormatText.Equals(value) = False Then
                _FormatText = value
                NotifyPropertyChanged("FormatText")
            End If
        End Set
    End Property

    Private _PreviewText As String
    Public Property PreviewText As String
        Get
            Return _PreviewText
        End Get
        Set(ByVal value As String)
            If _PreviewText Is Nothing OrElse _PreviewText.Equals(value) = False Then
                _PreviewText = value
                NotifyPropertyChanged("PreviewText")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gates every smart-edit handler below: KeyUp, PreviewKeyDown and PreviewMouseUp.
    ''' </summary>
    Private _UseSmartEdit As Boolean = True
    Public Property UseSmartEdit As Boolean
        Get
            Return _UseSmartEdit
        End Get
        Set(ByVal value As Boolean)
            If _UseSmartEdit.Equals(value) = False Then
                _UseSmartEdit = value
                NotifyPropertyChanged("UseSmartEdit")
            End If
        End Set
    End Property


    Private _SelectedStation As OCPStation
    Public Property SelectedStation As OCPStation
        Get
            Return _SelectedStation
        End Get
        Set(ByVal value As OCPStation)
            ' Passing Nothing to the constructor still stores it and runs UpdatePreview, which
            ' then sets an empty preview.
            If _SelectedStation Is Nothing OrElse _SelectedStation.Equals(value) = False Then
                _SelectedStation = value
                NotifyPropertyChanged("SelectedStation")
                UpdatePreview()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The tag list is at most two levels deep: a group holds items or subgroups, and each subgroup
    ''' entry is cast straight to OcpTagGroupItem.
    ''' </summary>
    Private Sub ListTags()
        Dim NewItem As Func(Of RadTreeViewItem, String, String, RadTreeViewItem) = Function(parent As RadTreeViewItem, text As String, tag As String)
                                                                                        Dim item As New RadTreeViewItem()
                                                                                        item.Header = text
                                                                                        item.Tag = tag
                                                                                        If parent Is Nothing Then
                                                                                            TagsTreeview.Items.Add(item)
                                                                                        Else
                                                                                            parent.Items.Add(item)
                                                                                        End If
                                                                                        Return item
                                                                                    End Function

        ' Group and subgroup nodes get the folder image and no tag, while leaves carry the tag
        ' string that AddTag inserts.
        Dim tags = Formats.OcpTagDecoder.GetTagsList()
        For Each tagGroup In tags
            Dim groupItem = NewItem(Nothing, tagGroup.Title, Nothing)
            groupItem.IsExpanded = tagGroup.IsExpanded
            groupItem.DefaultImageSrc = FindResource("OpenFolder16Image")
            For Each item In tagGroup.Items
                Dim isGroup As Boolean = item.IsGroup
                If isGroup = True Then
                    Dim subGroup = CType(item, OCP.OcpTagGroup)
                    Dim subGroupItem = NewItem(groupItem, subGroup.Title, Nothing)
                    subGroupItem.DefaultImageSrc = FindResource("OpenFolder16Image")
                    For Each subItem As OcpTagGroupItem In subGroup.Items
                        NewItem(subGroupItem, subItem.Name, subItem.Tag)
                    Next
                Else
                    Dim subItem = CType(item, OcpTagGroupItem)
                    NewItem(groupItem, subItem.Name, subItem.Tag)
                End If
            Next
        Next
    End Sub


    Private Sub TagsTreeview_SelectedItemChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles TagsTreeview.SelectionChanged
        ' The command's enabled state depends on the selected node, so it has to be re-queried on
        ' every selection change.
        AddTagCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub ScriptTextbox_KeyUp(sender As Object, e As KeyEventArgs) Handles ScriptTextbox.KeyUp
        If UseSmartEdit = True Then SelectTag(ScriptTextbox)

    End Sub

    Private Sub ScriptTextbox_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles ScriptTextbox.PreviewKeyDown
        If UseSmartEdit = True Then
            Dim selection = ScriptTextbox.SelectionStart
            If e.Key = Key.Back Then
                ' Mid is 1-based, so position selection is the character just before the caret.
                If selection <> 0 AndAlso ScriptTextbox.SelectionLength = 0 AndAlso Mid(ScriptTextbox.Text, selection, 1) = ">" Then
                    ' The backward scan stops at the first ">" and leaves an ordinary backspace.
                    ' At a "<" it selects the whole tag without handling the key, so the text box
                    ' then deletes the selection. For "ab<X>" with the caret at 5, "<" is found at
                    ' 3, giving SelectionStart 2 and length 3.
                    For index = selection - 1 To 1 Step -1
                        If Mid(ScriptTextbox.Text, index, 1) = ">" Then
                            Exit For
                        ElseIf Mid(ScriptTextbox.Text, index, 1) = "<" Then
                            ScriptTextbox.SelectionStart = index - 1
                            ScriptTextbox.SelectionLength = selection - index + 1
                            Exit Sub
                        End If
                    Next
                    Exit Sub
                End If
            ElseIf e.Key = Key.Left Then
                ' The selection collapses one place past its start and the key stays unhandled, so
                ' the text box's own Left move leaves the caret at the former selection start.
                If ScriptTextbox.SelectionLength > 0 Then
                    ScriptTextbox.SelectionLength = 0
                    ScriptTextbox.SelectionStart += 1
                    Exit Sub
                End If
            ElseIf e.Key = Key.Delete Then
                ' Removes from "<" through the next ">". For "a<X>b" with the caret at 1, ">" is
                ' at 3, so Remove(1, 3) leaves "ab". The key is marked handled so no further
                ' character is deleted. Without a closing ">", Delete behaves normally.
                If ScriptTextbox.SelectionLength = 0 AndAlso ScriptTextbox.Text.Length > 0 AndAlso selection < ScriptTextbox.Text.Length AndAlso ScriptTextbox.Text.Substring(selection, 1) = "<" Then
                    Dim index = ScriptTextbox.Text.IndexOf(">", selection + 1)
                    If index >= 0 Then
                        ScriptTextbox.Text = ScriptTextbox.Text.Remove(selection, index - selection + 1)
                        ScriptTextbox.SelectionStart = selection
                        e.Handled = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ScriptTextbox_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles ScriptTextbox.PreviewMouseUp
        ' Skipped while the right button is down.
        If e.RightButton <> MouseButtonState.Pressed AndAlso UseSmartEdit = True Then SelectTag(ScriptTextbox)
    End Sub

    ''' <summary>
    ''' Expands the caret into the enclosing "&lt;...&gt;" tag. InStr is 1-based, so starting at
    ''' SelectionStart includes the character just before the caret. If the next "&lt;" lies before
    ''' the next "&gt;" and is not that character, the caret is before a tag and nothing changes.
    ''' Otherwise the method scans back for "&lt;", and a "&gt;" found first means the caret is
    ''' outside any tag. For "ab&lt;XY&gt;cd" with the caret at 4, "&gt;" is at 6 and "&lt;" is
    ''' found at 3, which selects start 2, length 4.
    ''' </summary>
    Private Sub SelectTag(textbox As System.Windows.Controls.TextBox)
        Dim idx As Integer = textbox.SelectionStart
        If idx = 0 Then
            idx = 1
        End If
        Dim tagEnd = InStr(idx, textbox.Text, ">")
        If tagEnd > 0 Then
            ' ">>" is not treated as the end of a tag.
            If Mid(textbox.Text, tagEnd + 1, 1) = ">" Then
                Exit Sub
            End If
            Dim tagStart = InStr(idx, textbox.Text, "<")
            If tagStart = 0 Or tagStart > tagEnd Or tagStart = textbox.SelectionStart Then
                tagStart = textbox.SelectionStart
                While tagStart >= 1
                    If Mid(textbox.Text, tagStart, 1) = ">" Then
                        Exit Sub
                    End If
                    If Mid(textbox.Text, tagStart, 1) = "<" Then
                        textbox.SelectionStart = tagStart - 1
                        textbox.SelectionLength = tagEnd - tagStart + 1
                        Return
                    End If
                    tagStart = tagStart - 1
                End While
            End If
        End If
    End Sub

    Private Sub ScriptTextbox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles ScriptTextbox.TextChanged
        UpdatePreview()
    End Sub
    Private Sub UpdatePreview()
        If SelectedStation Is Nothing Then
            PreviewText = ""
        Else
            ' The preview is empty whenever there is no station.
            PreviewText = Formats.OcpTagDecoder.OcpProcessString(ScriptTextbox.Text, SelectedStation, "", Nothing, Global.GaldeLio.MyriadCore6.Ocp.OcpStringEncodingEnum.None)
        End If
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        Try
            ' Any exception from setting DialogResult is ignored, for example when the window was
            ' opened with Show rather than ShowDialog.
            DialogResult = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
    End Sub
    Private Sub TreeViewItem_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' Climbs the visual tree from the clicked element to its RadTreeViewItem.
        Dim depObj = CType(e.OriginalSource, DependencyObject)
        While Not depObj Is Nothing AndAlso TypeOf (depObj) IsNot RadTreeViewItem
            depObj = HelperWpf.FindParent(Of RadTreeViewItem)(depObj)
        End While
        Dim element = TryCast(depObj, RadTreeViewItem)
        If element IsNot Nothing Then
            ' Marking the event handled replaces the tree's default double-click behaviour with
            ' the handling below.
            e.Handled = True
            If element.Items.Count = 0 Then
                ' Runs against the tree's selected item, not against element itself.
                If AddTagCommand.CanExecute = True Then AddTagCommand.Execute()
            Else
                element.IsExpanded = Not element.IsExpanded
            End If
        End If
    End Sub

    Private Sub SeeAllTagsButton_Click(sender As Object, e As RoutedEventArgs) Handles SeeAllTagsButton.Click
        Dim filePath As String = ""
        Try
            ' Overwrites any earlier copy of the file.
            filePath = IO.Path.Combine(My.Application.SharedSettings.FileLocations.Data, "MyriadOCPv6Tags.txt")
            ' The tag decoder's tags, group by group, are written to the file before it is opened.
            Dim lines As New List(Of String)
            For Each tagGroup In Formats.OcpTagDecoder.GetTagsList()
                lines.Add(tagGroup.Title)
                For Each item In tagGroup.Items
                    If item.IsGroup Then
                        Dim subGroup = CType(item, OCP.OcpTagGroup)
                        lines.Add("  " & subGroup.Title)
                        ' Subgroup tags are indented four spaces as "tag  name", and direct items
                        ' are indented two spaces, with a blank line after each group.
                        lines.AddRange(subGroup.Items.Cast(Of OcpTagGroupItem).Select(Function(t) $"    {t.Tag}  {t.Name}"))
                    Else
                        Dim tagItem = CType(item, OcpTagGroupItem)
                        lines.Add($"  {tagItem.Tag}  {tagItem.Name}")
                    End If
                Next
                lines.Add("")
            Next
            IO.File.WriteAllLines(filePath, lines)
            Process.Start(filePath)
        Catch ex As Exception
            ' filePath is still empty if building the path failed.
            DebugCode.ReportError(String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.OpeningTempFileToShowTagsErrorText, filePath), ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' The values 0 to 2 are the combo box indices that AddTag maps to NOW, PREVIOUS and NEXT. No
    ''' member has the value 3, which AddTag maps to COMING.
    ''' </summary>
    Public Enum ItemTypeEnum As Integer
        <Description("Current Item")>
        Current = 0
        <Description("Previous Item")>
        Previous = 1
        <Description("Next Item")>
        [Next] = 2
    End Enum

End Class
