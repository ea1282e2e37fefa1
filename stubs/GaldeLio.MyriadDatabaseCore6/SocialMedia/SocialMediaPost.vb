' Stand-in for GaldeLio.MyriadDatabaseCore6's social media posting (Myriad database library): the social
' networks and in-app notifications can't be had here, so each post is recorded, with its network,
' station and message, as a JSON file in the profile's social folder (FileLocations.Social) and goes
' no further.
Imports Newtonsoft.Json

Namespace SocialMedia

  Public Enum SocialNetworkEnum
    Twitter
    Facebook
    Bluesky
    InAppNotification
  End Enum

End Namespace

Partial Public Class MyriadDatabase

  ''' <summary>Records the station's post to one network in the social folder.</summary>
  Public Function PostToSocialNetworkAsync(network As SocialMedia.SocialNetworkEnum, stationId As Integer, message As String) As Task
    Return Task.Run(
      Sub()
        IO.Directory.CreateDirectory(FileLocations.Social)
        Dim file = IO.Path.Combine(FileLocations.Social, $"{Date.UtcNow:yyyyMMdd-HHmmss-fffffff}-{stationId}-{network}.json")
        IO.File.WriteAllText(file, JsonConvert.SerializeObject(New With {.Network = network.ToString, .StationId = stationId, .Message = message}, Formatting.Indented))
      End Sub)
  End Function

End Class
