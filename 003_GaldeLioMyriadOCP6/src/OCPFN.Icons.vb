Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadOCP6.Outputs

''' <summary>The image of an output's type, from the application's resources.</summary>
Partial Public Module OCPFN

    ''' <summary>The resource HttpIcon, IpSerialIcon, DABIcon, DABifyIcon, ArqivaDABIcon or FileFtpIcon for the output's type, found from the owner window.</summary>
    Public Function GetOutputIcon(output As OcpOutputBase, owner As System.Windows.FrameworkElement) As System.Windows.Media.ImageSource
        Dim key As String
        Select Case output?.OutputType
            Case OutputTypeEnum.IpSerial : key = "IpSerialIcon"
            Case OutputTypeEnum.Dab : key = "DABIcon"
            Case OutputTypeEnum.DABify : key = "DABifyIcon"
            Case OutputTypeEnum.ArqivaDab : key = "ArqivaDABIcon"
            Case OutputTypeEnum.FileFtp : key = "FileFtpIcon"
            Case Else : key = "HttpIcon"
        End Select
        Return TryCast(owner.TryFindResource(key), System.Windows.Media.ImageSource)
    End Function

End Module
