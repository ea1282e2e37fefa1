'------------------------------------------------------------------------------
' Strongly typed access to DatabaseResources.resx (the form the resource generator writes).
'------------------------------------------------------------------------------
Namespace My.Resources

    Friend Module DatabaseResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.MyriadOCP6.DatabaseResources", GetType(DatabaseResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property CommunicatingWithTheRemoteStationErrorText() As String
            Get
                Return ResourceManager.GetString("CommunicatingWithTheRemoteStationErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ConnectingToRemoteStationEllipsisText() As String
            Get
                Return ResourceManager.GetString("ConnectingToRemoteStationEllipsisText", Culture)
            End Get
        End Property

        Friend ReadOnly Property FileLocationsCouldNotBeSavedText() As String
            Get
                Return ResourceManager.GetString("FileLocationsCouldNotBeSavedText", Culture)
            End Get
        End Property

        Friend ReadOnly Property OpeningRemoteStationEllipsisText() As String
            Get
                Return ResourceManager.GetString("OpeningRemoteStationEllipsisText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ToolsSharedSettingsCouldNotBeSavedText() As String
            Get
                Return ResourceManager.GetString("ToolsSharedSettingsCouldNotBeSavedText", Culture)
            End Get
        End Property

    End Module

End Namespace
