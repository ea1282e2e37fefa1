' Stand-in for the database library's enabler code (licence) features.
Namespace Stations

  <Flags>
  Public Enum EnablerCodeFeaturesFlags
    None = 0
    AutoImporter = 1
  End Enum

End Namespace
