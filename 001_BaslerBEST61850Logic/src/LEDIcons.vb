''' <summary>
''' Members take the values 0 to 4 in the order listed.
''' </summary>
Public Enum LEDIcons
    BaslerLogo
    Green
    Yellow
    Red
    NonBaslerLogo
End Enum
