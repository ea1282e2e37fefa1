'------------------------------------------------------------------------------
' Strongly typed access to GeneralResources.resx (the form the resource generator writes).
'------------------------------------------------------------------------------
Namespace My.Resources

    Friend Module GeneralResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.MyriadOCP6.GeneralResources", GetType(GeneralResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ConnectedLoggingInEllipsisText() As String
            Get
                Return ResourceManager.GetString("ConnectedLoggingInEllipsisText", Culture)
            End Get
        End Property

        Friend ReadOnly Property CreatingTheFileLocationValueErrorText() As String
            Get
                Return ResourceManager.GetString("CreatingTheFileLocationValueErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property DeleteTheFilePromptText() As String
            Get
                Return ResourceManager.GetString("DeleteTheFilePromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingSettingsFromFilenameErrorText() As String
            Get
                Return ResourceManager.GetString("ReadingSettingsFromFilenameErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SavingSettingsToFilenameErrorText() As String
            Get
                Return ResourceManager.GetString("SavingSettingsToFilenameErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SelectFilenameText() As String
            Get
                Return ResourceManager.GetString("SelectFilenameText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SendingTheSocialPostErrorText() As String
            Get
                Return ResourceManager.GetString("SendingTheSocialPostErrorText", Culture)
            End Get
        End Property

    End Module

End Namespace
