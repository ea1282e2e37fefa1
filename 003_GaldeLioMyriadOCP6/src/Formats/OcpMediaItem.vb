Imports GaldeLio.MyriadCore6

Namespace Formats

    ''' <summary>
    ''' A media item as OCP receives it from the playout (or from the database in a manual update).
    ''' Its XML is one element whose children are mediaId, itemType, title, artist, notes,
    ''' duration (seconds), imageFilename and startTimeUtc (round-trip date); missing ones stay empty.
    ''' </summary>
    Public Class OcpMediaItem

        Public Class OcpMediaEvent
            Public Property Artist As String = ""
            Public Property Title As String = ""
        End Class

        Public Property MediaId As Integer
        Public Property ItemType As MediaItemTypes
        Public Property [Event] As New OcpMediaEvent
        Public Property Notes As String = ""
        Public Property Duration As TimeSpan
        Public Property ImageFilename As String = ""
        Public Property StartTimeUtc As Date

        Public Sub SetXml(xml As String)
            Dim root = XElement.Parse(xml)
            Dim value = Function(name As String) If(root.Element(name)?.Value, "")
            MediaId = CInt(Val(value("mediaId")))
            Dim itemType As MediaItemTypes
            If [Enum].TryParse(value("itemType"), True, itemType) Then Me.ItemType = itemType
            [Event] = New OcpMediaEvent With {.Title = value("title"), .Artist = value("artist")}
            Notes = value("notes")
            Duration = TimeSpan.FromSeconds(Val(value("duration")))
            ImageFilename = value("imageFilename")
            Dim start As Date
            If Date.TryParse(value("startTimeUtc"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, start) Then StartTimeUtc = start
        End Sub

        Public Function Copy() As OcpMediaItem
            Dim result = CType(MemberwiseClone(), OcpMediaItem)
            result.Event = New OcpMediaEvent With {.Artist = [Event]?.Artist, .Title = [Event]?.Title}
            Return result
        End Function

    End Class

End Namespace
