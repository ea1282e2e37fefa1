' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output types (Myriad database, can't be had).
Imports System.ComponentModel

Namespace OCP

  Public Enum OutputTypeEnum
    None
    <Description("HTTP")> Http
    <Description("IP/Serial")> IpSerial
    <Description("DAB")> Dab
    <Description("DABify")> DABify
    <Description("Arqiva DAB")> ArqivaDab
    <Description("File/FTP")> FileFtp
    <Description("GaldeLio")> GaldeLio
    Crispin
    PSD
    BroadcastDotRadio
    [Event]
    Custom
    Encoder
    File
    Travel
    ClockSync
    Facebook
    Twitter
    LiveEventMedia
  End Enum

End Namespace
