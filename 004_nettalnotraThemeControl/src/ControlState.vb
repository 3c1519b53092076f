''' <summary>
''' Visual states a themed control tracks for hover, press and disabled painting.
''' </summary>
Public Enum ControlState
    Normal
    Hot
    Pressed
    Disabled
End Enum
