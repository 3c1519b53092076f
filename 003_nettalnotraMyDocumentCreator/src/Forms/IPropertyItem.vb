Namespace Forms
''' <summary>
''' PropertyList に表示・編集させる項目
''' </summary>
Public Interface IPropertyItem
    Property Name() As String

    Property Value() As String

    Property DefaultValue() As String

    Property ValueType() As PropertyValueType

    ''' <summary>
    ''' EnumSelectList holds the choices for EnumSelect items; in the example it is a list of
    ''' strings such as "False" and "True".
    ''' </summary>
    Property EnumSelectList() As System.Collections.IList
    Property Description() As String

    Enum PropertyValueType As Integer
        StringDirect = 0
        StringWithDialog = 1
        EnumSelect = 2
        ColorPreviewDialog = 3
    End Enum

    ''' <summary>
    ''' Value is always text, so colour items convert with ToColor from the stored string to a Color
    ''' and with FromColor back to a string, such as "SteelBlue".
    ''' </summary>
    Function ToColor(ByVal value As String) As System.Drawing.Color
    Function FromColor(ByVal value As System.Drawing.Color) As String
End Interface
End Namespace
