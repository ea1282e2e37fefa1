' Stand-in for GaldeLio.MyriadDatabaseCore6's notification channels and subscriptions: their
' settings are kept (Storage); nothing is sent, as no mail or push service can be reached here.
Imports System.ComponentModel
Namespace Notifications
  Partial Public MustInherit Class ChannelBase
    Public Class SendSimpleNotificationResult
      Public Property SuccessfullySent As New List(Of String)
      Public Property FailedToSend As New List(Of String)
    End Class

    Public MustOverride ReadOnly Property ChannelType As ChannelTypeEnum
    <Newtonsoft.Json.JsonIgnore> Public Property IsEdited As Boolean

    ''' <summary>Every recipient fails: no sending service is available in this build.</summary>
    Public Function SendSimpleNotificationAsync(params As NotificationParams, recipients As List(Of String)) As Task(Of SendSimpleNotificationResult)
      Return Task.FromResult(New SendSimpleNotificationResult With {.FailedToSend = recipients.ToList})
    End Function
  End Class

  Partial Public Class ChannelSettingsBase
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Sub NotifyPropertyChanged(name As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
  End Class

  Partial Public Class EmailAddressInfo
    Public Property Address As String
    Public Property DisplayName As String
  End Class

  Partial Public Class EmailServerSettings
    Public Property Xml As String
    Public Function GetXml() As String
      Return Xml
    End Function
    Public Sub SetXml(xml As String)
      Me.Xml = xml
    End Sub
  End Class

  Partial Public Class EmailChannelSettings
    Inherits ChannelSettingsBase
    Public Property EmailSender As New EmailAddressInfo
    Public Property EmailServer As New EmailServerSettings
    Public ReadOnly Property Summary As String
      Get
        Return If(EmailSender.Address, "")
      End Get
    End Property
  End Class

  Partial Public Class PushoverChannelSettings
    Inherits ChannelSettingsBase
    Public Property ApplicationAPIKey As String
    Public ReadOnly Property Summary As String
      Get
        Return If(String.IsNullOrEmpty(ApplicationAPIKey), "", "API key set")
      End Get
    End Property
  End Class

  Partial Public Class EmailChannel
    Inherits ChannelBase
    Public Overrides ReadOnly Property ChannelType As ChannelTypeEnum = ChannelTypeEnum.Email
    Public Property Settings As New EmailChannelSettings
  End Class

  Partial Public Class PushoverChannel
    Inherits ChannelBase
    Public Overrides ReadOnly Property ChannelType As ChannelTypeEnum = ChannelTypeEnum.Pushover
    Public Property Settings As New PushoverChannelSettings
  End Class

  Partial Public Class Subscription
    Public Property NotificationType As NotificationTypeEnum
    Public Property Recipients As New List(Of String)
    Public Property NotificationReference As String
    Public Property ChannelReference As String
    Public ReadOnly Property NotificationTypeGroup As NotificationTypeEnum
      Get
        Return CType((CInt(NotificationType) \ 1000) * 1000, NotificationTypeEnum)
      End Get
    End Property
    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property NotificationTypeGroupDescription As String
      Get
        Return Common6.EnumDescription(NotificationTypeGroup)
      End Get
    End Property
    ''' <summary>The recipients as one comma-separated text, for editing.</summary>
    <Newtonsoft.Json.JsonIgnore> Public Property RecipientsText As String
      Get
        Return String.Join(", ", Recipients)
      End Get
      Set(value As String)
        Recipients = If(value, "").Split(","c).Select(Function(r) r.Trim).Where(Function(r) r <> "").ToList
      End Set
    End Property
    Public ReadOnly Property NotificationClass As NotificationClassEnum
      Get
        Return GetNotificationClassForType(NotificationType)
      End Get
    End Property

    Public Shared Function GetNotificationClassForType(type As NotificationTypeEnum) As NotificationClassEnum
      Return If(CInt(type) \ 1000 = 5, NotificationClassEnum.PlayoutBackup, NotificationClassEnum.General)
    End Function
  End Class

  Partial Public Class StorageResult(Of T)
    Public Property Result As T
    Public Property FailOrExceptionMessage As String
  End Class

  ''' <summary>Channels and subscriptions as JSON files in the database folder.</summary>
  Partial Public Class Storage
    Private Shared ReadOnly Json As New Newtonsoft.Json.JsonSerializerSettings With {.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto}
    Private ReadOnly _database As MyriadDatabase

    Public Sub New(database As MyriadDatabase)
      _database = database
    End Sub

    Private Function Read(Of T As New)(name As String) As T
      Dim file = IO.Path.Combine(_database.DatabaseFolder, name)
      Return If(IO.File.Exists(file), Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(IO.File.ReadAllText(file), Json), New T)
    End Function

    Private Sub Write(name As String, value As Object)
      IO.File.WriteAllText(IO.Path.Combine(_database.DatabaseFolder, name), Newtonsoft.Json.JsonConvert.SerializeObject(value, GetType(Object), Json))
    End Sub

    ''' <summary>With none stored, the database's one e-mail and one Pushover channel, with empty settings.</summary>
    Public Function ReadChannelsAsync(filter As Object, includeDeleted As Boolean) As Task(Of List(Of ChannelBase))
      Dim channels = Read(Of List(Of ChannelBase))("NotificationChannels.json")
      If channels.Count = 0 Then channels.AddRange(New ChannelBase() {New EmailChannel, New PushoverChannel})
      Return Task.FromResult(channels)
    End Function

    Public Function WriteChannelsAsync(channels As List(Of ChannelBase), editedOnly As Boolean, silent As Boolean) As Task
      Write("NotificationChannels.json", channels)
      Return Task.CompletedTask
    End Function

    Public Function ReadSubscriptionsAsync(notificationClass As NotificationClassEnum?, reference As Object) As Task(Of StorageResult(Of List(Of Subscription)))
      Dim all = Read(Of List(Of Subscription))("NotificationSubscriptions.json")
      If notificationClass.HasValue Then all = all.Where(Function(s) s.NotificationClass = notificationClass.Value).ToList
      Return Task.FromResult(New StorageResult(Of List(Of Subscription)) With {.Result = all})
    End Function

    ''' <summary>Replaces the subscriptions of the class, keeping the others.</summary>
    Public Function WriteSubscriptionsAsync(notificationClass As NotificationClassEnum, subscriptions As List(Of Subscription), silent As Boolean) As Task
      Dim all = Read(Of List(Of Subscription))("NotificationSubscriptions.json").Where(Function(s) s.NotificationClass <> notificationClass).ToList
      all.AddRange(subscriptions)
      Write("NotificationSubscriptions.json", all)
      Return Task.CompletedTask
    End Function
  End Class
End Namespace
