''' <summary>
''' Members take the values 0 to 4 in the order listed.
''' </summary>
Public Enum LEDIcons
    BaslerLogo
    Green
    Yellow
    Red
    NonBaslerLogo
    ' Names the shell uses: None (an SCD node) shows the logo, Blue a non-Basler IED.
    None = BaslerLogo
    GreenLED = Green
    Good = Green
    RedLED = Red
    SingleYellow = Yellow
    NeedsUpload = Yellow
    Modified = Yellow
    Blue = NonBaslerLogo
End Enum
