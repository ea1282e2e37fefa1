' Stand-in for the database library's MenuTotalsToTurnOff (media browser option).
Public Enum MenuTotalsToTurnOff
  None
End Enum
