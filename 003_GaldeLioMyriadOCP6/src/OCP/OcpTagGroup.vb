' Models a tag tree in which a group's Items hold leaf name/tag pairs or nested groups, told apart
' by IsGroup.
Namespace OCP
    Public Class OcpTagGroupBase
        Public IsGroup As Boolean
    End Class

    Public Class OcpTagGroupItem
        Inherits OcpTagGroupBase

        Public Name As String
        Public Tag As String

        Public Sub New(ByVal nameValue As String, ByVal tagValue As String)
            Me.Name = nameValue
            Me.Tag = tagValue
        End Sub
    End Class

    Public Class OcpTagGroup
        Inherits OcpTagGroupBase

        Public Title As String
        ''' <summary>
        ''' Items mix leaves and subgroups, so check IsGroup before casting; leaves never set it,
        ''' leaving it False.
        ''' </summary>
        Public Items As New List(Of OcpTagGroupBase)
        Public IsExpanded As Boolean

        Public Sub New(ByVal titleValue As String)
            Me.Title = titleValue
            Me.IsGroup = True
        End Sub
    End Class
End Namespace
