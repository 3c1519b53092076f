''' <summary>
''' String settings addressed by company, product and section names: values are written by key and
''' read back with a caller-supplied fallback.
''' </summary>
Public Interface IApplicationSection
    Property Company() As String
    Property Product() As String
    Property Section() As String
    Sub WriteKeyValue(ByVal key As String, ByVal value As String)
    Function ReadKeyValue(ByVal key As String, ByVal defaultvalue As String) As String
End Interface
