Imports System.Text.RegularExpressions
Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadOCP6.OCP

Namespace Formats

    ''' <summary>
    ''' Turns a format string into the text an output sends. Tags such as &lt;OCP_NOW_ITEMTITLE&gt;
    ''' are replaced with the station's values (escaped as the encoding asks); an unknown tag is
    ''' left as written. A conditional section [(&lt;TAG&gt;=Value)text] or [(&lt;TAG&gt;!=Value)text] gives
    ''' its text only when the condition holds (compared without case).
    ''' </summary>
    Public Class OcpTagDecoder

        ''' <summary>
        ''' Each pair is a tag suffix and its display label. GetTagsList uses the pairs to build the
        ''' NOW and NEXT groups, and GetTagValue uses the suffixes to reject an unknown item tag
        ''' before looking up a value.
        ''' </summary>
        Private Shared ReadOnly ItemTags As String()() = {
            ({"ITEMTITLE", "Title"}), ({"ARTISTNAMES", "Artist names"}), ({"ITEMTYPE", "Item type"}), ({"NOTES", "Notes"}),
            ({"MEDIAID", "Media id"}), ({"DURATION", "Duration"}), ({"STARTTIME", "Start time"}), ({"IMAGEFILENAME", "Image file name"})}

        ''' <summary>
        ''' The first alternative matches a conditional section, with the condition ending at the
        ''' first ")" and the body at the first "]". A body therefore cannot itself contain "]". The
        ''' second alternative matches a tag made of uppercase letters, digits and underscores.
        ''' </summary>
        Private Shared ReadOnly Pattern As New Regex("\[\((?<cond>[^)]*)\)(?<body>[^\]]*)\]|<(?<tag>OCP_[A-Z0-9_]+)>")

        ''' <summary>
        ''' Builds the tag picker's groups. NOW and NEXT get the same eight item tags, followed by
        ''' the show group and the station group. Every tag text here is one that GetTagValue
        ''' resolves.
        ''' </summary>
        Public Shared Function GetTagsList() As List(Of OcpTagGroup)
            Dim result As New List(Of OcpTagGroup)
            For Each slot In {({"NOW", "Now playing"}), ({"NEXT", "Next item"})}
                ' Only the now-playing group starts expanded.
                Dim group As New OcpTagGroup(slot(1)) With {.IsExpanded = slot(0) = "NOW"}
                For Each t In ItemTags
                    group.Items.Add(New OcpTagGroupItem(t(1), $"<OCP_{slot(0)}_{t(0)}>"))
                Next
                result.Add(group)
            Next
            Dim show As New OcpTagGroup("Show")
            show.Items.Add(New OcpTagGroupItem("Show title", "<OCP_SHOW_TITLE>"))
            show.Items.Add(New OcpTagGroupItem("Presenter", "<OCP_SHOW_PRESENTER>"))
            show.Items.Add(New OcpTagGroupItem("Description", "<OCP_SHOW_DESCRIPTION>"))
            result.Add(show)
            Dim other As New OcpTagGroup("Station, date and time")
            other.Items.Add(New OcpTagGroupItem("Station id", "<OCP_STATION_ID>"))
            other.Items.Add(New OcpTagGroupItem("Station reference", "<OCP_STATION_REFERENCE>"))
            other.Items.Add(New OcpTagGroupItem("Date", "<OCP_DATE>"))
            other.Items.Add(New OcpTagGroupItem("Time", "<OCP_TIME>"))
            result.Add(other)
            Return result
        End Function

        ''' <summary>
        ''' text with its tags replaced from station (and item, when given, in place of the station's
        ''' current item); appendText is added to a result that is not empty.
        ''' </summary>
        Public Shared Function OcpProcessString(text As String, station As OCPStation, appendText As String, item As OcpLogItem, encoding As OcpStringEncodingEnum) As String
            ' Returning "" here also means appendText is not added.
            If String.IsNullOrEmpty(text) Then Return ""
            ' A given item replaces the station's current item for NOW tags only. NEXT tags still
            ' come from the station.
            Dim current = If(item, station?.CurrentItem)
            Dim lookup = Function(tag As String) GetTagValue(tag, station, current)
            ' A plain tag becomes its encoded value, and an unknown tag is returned as matched. A
            ' conditional section is removed when its condition fails; otherwise its body's tags
            ' are replaced. Because a body holds no "]", only tags can match inside it.
            Dim result = Pattern.Replace(text,
                Function(m As Match) As String
                    If m.Groups("tag").Success Then
                        Dim value = lookup(m.Groups("tag").Value)
                        Return If(value Is Nothing, m.Value, Encode(value, encoding))
                    End If
                    ' The condition is tested on raw values, before any encoding.
                    If Not ConditionHolds(m.Groups("cond").Value, lookup) Then Return ""
                    Return Pattern.Replace(m.Groups("body").Value,
                        Function(b As Match)
                            Dim value = If(b.Groups("tag").Success, lookup(b.Groups("tag").Value), Nothing)
                            Return If(value Is Nothing, b.Value, Encode(value, encoding))
                        End Function)
                End Function)
            ' A result emptied by failed conditions gets no appendText. For example,
            ' "[(<OCP_NOW_NOTES>!=)<OCP_NOW_NOTES>]" with empty notes gives "" and nothing is
            ' appended.
            If result <> "" AndAlso Not String.IsNullOrEmpty(appendText) Then result &= appendText
            Return result
        End Function

        Private Shared Function ConditionHolds(condition As String, lookup As Func(Of String, String)) As Boolean
            ' "!=" is checked first because it also contains "=". Splitting on "=" would leave "!"
            ' at the end of the left side.
            Dim negate = condition.Contains("!=")
            ' The split makes at most two parts, so the value on the right may contain further
            ' "=". A condition with no operator gives False.
            Dim parts = condition.Split({If(negate, "!=", "=")}, 2, StringSplitOptions.None)
            If parts.Length < 2 Then Return False
            ' Tags on both sides are replaced without encoding, unknown tags stay as written, and
            ' the result is trimmed.
            Dim replace = Function(s As String) Pattern.Replace(s, Function(m) If(m.Groups("tag").Success, If(lookup(m.Groups("tag").Value), m.Value), m.Value)).Trim
            Dim equal = String.Equals(replace(parts(0)), replace(parts(1)), StringComparison.OrdinalIgnoreCase)
            ' Xor flips the comparison for "!=". For example, with "<OCP_NOW_ARTISTNAMES>!=" and
            ' artist "Abc", the comparison is "Abc" against "": equal is False and negate is True,
            ' so the condition holds.
            Return equal Xor negate
        End Function

        ''' <summary>The tag's value, or Nothing when the tag is unknown.</summary>
        Private Shared Function GetTagValue(tag As String, station As OCPStation, current As OcpLogItem) As String
            ' With no station, the fixed tags give "", except the date and time tags.
            Dim settings = station?.Settings
            Select Case tag
                Case "OCP_SHOW_TITLE" : Return StripChevrons(station?.ShowInfo?.Title, settings?.RemoveShowPresenterChevrons)
                Case "OCP_SHOW_PRESENTER" : Return StripChevrons(station?.ShowInfo?.Presenter, settings?.RemoveShowPresenterChevrons)
                Case "OCP_SHOW_DESCRIPTION" : Return If(station?.ShowInfo?.Description, "")
                Case "OCP_STATION_ID" : Return If(station Is Nothing, "", station.StationId.ToString)
                Case "OCP_STATION_REFERENCE" : Return If(settings?.StationReference, "")
                ' The date uses the current culture's short date pattern, and the time uses a
                ' 24-hour clock.
                Case "OCP_DATE" : Return Date.Now.ToString("d")
                Case "OCP_TIME" : Return Date.Now.ToString("HH:mm:ss")
            End Select
            Dim item As OcpLogItem
            If tag.StartsWith("OCP_NOW_") Then
                item = current
            ElseIf tag.StartsWith("OCP_NEXT_") Then
                item = station?.GetNextItem(0)
            Else
                Return Nothing
            End If
            ' The search starts at index 4, past the underscore after "OCP". For
            ' "OCP_NEXT_ITEMTITLE", the underscore is found at index 8, giving "ITEMTITLE".
            Dim name = tag.Substring(tag.IndexOf("_"c, 4) + 1)
            ' An unknown suffix gives Nothing, so the tag is left as written. A known suffix with
            ' no item gives "".
            If Not ItemTags.Any(Function(t) t(0) = name) Then Return Nothing
            If item Is Nothing Then Return ""
            Select Case name
                Case "ITEMTITLE" : Return StripChevrons(item.Title, settings?.RemoveArtistTitleChevrons)
                Case "ARTISTNAMES" : Return StripChevrons(item.ArtistNames, settings?.RemoveArtistTitleChevrons)
                Case "ITEMTYPE" : Return item.ItemType.ToString
                Case "NOTES" : Return If(item.Notes, "")
                Case "MEDIAID" : Return item.MediaId.ToString
                ' Minutes are not wrapped into hours. For example, 1 h 2 min 5 s gives "62:05".
                Case "DURATION" : Return $"{Math.Floor(item.Duration.TotalMinutes)}:{item.Duration.Seconds:00}"
                Case "STARTTIME"
                    Dim start = item.GetBaseEstimatedStartDateTimeUtc
                    ' Date.MinValue is treated as having no estimated start, which gives "".
                    Return If(start = Date.MinValue, "", start.ToLocalTime.ToString("HH:mm:ss"))
                ' Because of the check above, only IMAGEFILENAME reaches this case.
                Case Else ' IMAGEFILENAME
                    Dim image = item.MediaItem?.ImageFilename
                    ' A missing or empty image name falls back to the settings'
                    ' MissingImageFilename, or to "".
                    Return If(String.IsNullOrEmpty(image), If(settings?.MissingImageFilename, ""), image)
            End Select
        End Function

        ''' <summary>
        ''' Nothing becomes "". A Nothing flag counts as False. When stripping, "&lt;", "&gt;", "«"
        ''' and "»" are removed and the rest is trimmed.
        ''' </summary>
        Private Shared Function StripChevrons(value As String, strip As Boolean?) As String
            If value Is Nothing Then Return ""
            If strip.GetValueOrDefault Then Return value.Replace("<", "").Replace(">", "").Replace("«", "").Replace("»", "").Trim
            Return value
        End Function

        Private Shared Function Encode(value As String, encoding As OcpStringEncodingEnum) As String
            Select Case encoding
                ' The value is percent-escaped, so it can be placed in a URL's path or query.
                Case OcpStringEncodingEnum.Url : Return Uri.EscapeDataString(value)
                ' Markup characters become XML entities.
                Case OcpStringEncodingEnum.Xml : Return Security.SecurityElement.Escape(value)
                Case OcpStringEncodingEnum.Json
                    ' JsonConvert.ToString returns a quoted JSON string. The outer quotes are cut
                    ' off, leaving escaped text for insertion inside a string in a JSON template.
                    Dim quoted = Newtonsoft.Json.JsonConvert.ToString(value)
                    Return quoted.Substring(1, quoted.Length - 2)
                Case Else : Return value
            End Select
        End Function

    End Class

End Namespace
