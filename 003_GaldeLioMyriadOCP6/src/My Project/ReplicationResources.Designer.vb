'------------------------------------------------------------------------------
' Strongly typed access to ReplicationResources.resx (the form the resource generator writes).
'------------------------------------------------------------------------------
Namespace My.Resources

    Friend Module ReplicationResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.MyriadOCP6.ReplicationResources", GetType(ReplicationResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property CouldNotConnectToRemoteAddressErrorText() As String
            Get
                Return ResourceManager.GetString("CouldNotConnectToRemoteAddressErrorText", Culture)
            End Get
        End Property

    End Module

End Namespace
