' Stand-in for GaldeLio.Common6's XmlFn (GaldeLio library): reads and writes simple settings elements.
Partial Public Module XmlFn

  Public Function GetOrCreateElement(parent As XElement, name As String) As XElement
    Dim element = parent.Element(name)
    If element Is Nothing Then
      element = New XElement(name)
      parent.Add(element)
    End If
    Return element
  End Function

  Public Function ToXElement(value As Object, name As String) As XElement
    Return New XElement(name, If(value, "").ToString)
  End Function

  ''' <summary>The child element's value converted to the default's type, or the default when missing or unreadable.</summary>
  Public Function ReadXmlValue(Of T)(parent As XElement, name As String, defaultValue As T) As T
    Dim element = parent?.Element(name)
    If element Is Nothing Then Return defaultValue
    Try
      If GetType(T).IsEnum Then Return CType([Enum].Parse(GetType(T), element.Value, True), T)
      Return CType(Convert.ChangeType(element.Value, GetType(T), Globalization.CultureInfo.InvariantCulture), T)
    Catch ex As Exception
      Return defaultValue
    End Try
  End Function

  Public Function ReadSettingFromXml(Of T)(parent As XElement, name As String, defaultValue As T) As T
    Return ReadXmlValue(parent, name, defaultValue)
  End Function

End Module
