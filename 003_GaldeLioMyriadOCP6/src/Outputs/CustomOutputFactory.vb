' Builds an output object from an INI file on disk. The General/Type entry picks the concrete
' class, and OcpShared.CreateSettingsFromFile fills its settings from the same file. A missing
' file, an unparsable type, or a type with no branch here all return Nothing instead of throwing.
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Outputs

    Public Class CustomOutputFactory

        Public Shared Function CreateFromFile(filename As String, silentMode As Boolean) As OcpOutputBase

            If Not IO.File.Exists(filename) Then
                Return Nothing
            End If

            Dim iniFile As New cINIFile(filename)
            Dim outputType As OutputTypeEnum

            ' The Type text must name an OutputTypeEnum member. A numeric string also passes
            ' Enum.TryParse, and a number matching no handled member ends up in Case Else.
            If [Enum].TryParse(Of OutputTypeEnum)(iniFile.ReadString("General", "Type", -1), outputType) = False Then
                'Invalid output type
                Return Nothing
            End If

            Select Case outputType
                Case OutputTypeEnum.Event
                    Return Nothing

                Case OutputTypeEnum.Http
                    Dim newOutput As New HttpOutput
                    ' silentMode is passed on unchanged, so how reading behaves in that mode is
                    ' decided by CreateSettingsFromFile.
                    newOutput.Settings = OcpShared.CreateSettingsFromFile(outputType, iniFile, silentMode)
                    Return newOutput

                Case OutputTypeEnum.IpSerial
                    Dim newOutput As New IpSerialOutput
                    newOutput.Settings = OcpShared.CreateSettingsFromFile(outputType, iniFile, silentMode)
                    Return newOutput

                Case Else
                    Return Nothing
            End Select

        End Function

    End Class

End Namespace
