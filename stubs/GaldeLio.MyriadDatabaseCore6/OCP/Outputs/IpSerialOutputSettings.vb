' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' a TCP, UDP or serial port destination. SerialSettings is "baud,data bits,parity,stop bits"
' with the .NET Parity and StopBits numbers.
Namespace OCP.Outputs

  Public Class IpSerialOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.IpSerial)
    End Sub

    Public Enum IpSerialTypeEnum
      Serial
      Tcp
      Udp
    End Enum

    Public Enum HandshakeTypeEnum
      None
      XOnXOff
      RequestToSend
      RequestToSendXOnXOff
    End Enum

    Public Property Mode As IpSerialTypeEnum = IpSerialTypeEnum.Tcp
    Public Property ComPort As String = "COM1"
    Public Property SerialSettings As String = "9600,8,0,1"
    Public Property Handshaking As HandshakeTypeEnum
    Public Property NetworkAddress As String = ""
    Public Property NetworkPort As Integer
    Public Property CloseAfterSend As Boolean = True
    Public Property DelayClose As Boolean
    Public Property UseSlowSend As Boolean
    Public Property TravelActivateFormat As String = ""
    Public Property TravelDeactivateFormat As String = ""

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      If Mode = IpSerialTypeEnum.Serial Then
        If String.IsNullOrWhiteSpace(ComPort) Then Throw New ArgumentException("A COM port is required.")
      Else
        ValidateHostPort(NetworkAddress, NetworkPort)
      End If
    End Sub

  End Class

End Namespace
