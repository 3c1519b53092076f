''' <summary>
''' Contract for themed controls that expose a readable and writable ClassicOverrides flag.
''' </summary>
Public Interface IThemeControl

    Property ClassicOverrides() As Boolean

End Interface
