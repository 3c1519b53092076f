''' <summary>
''' PropertyItemClass - for PropertyList control
''' </summary>
Public Interface IPropertyItem
    Property Name As String

    Property Value As String

    Property DefaultValue As String

    Property ValueType As PropertyValueType

    Property EnumSelectList As IList
    Property Description As String

    ''' <summary>
    ''' Of these kinds, only ColorPreviewDialog changes behaviour in the code shown: it makes the
    ''' Value setter normalize strings into HTML color form.
    ''' </summary>
    Enum PropertyValueType As Integer
        StringDirect = 0
        StringWithDialog = 1
        EnumSelect = 2
        ColorPreviewDialog = 3
    End Enum


    Function ToColor(ByVal value As String) As System.Drawing.Color
    Function FromColor(ByVal value As System.Drawing.Color) As String
End Interface


<Serializable()>
Public Class PropertyItem
    Implements IPropertyItem

    ''' <summary>
    ''' The DefaultValue and Description setters turn Nothing into "", so after construction those
    ''' two never hold Nothing. Name, Value and the list are stored as given and can be Nothing.
    ''' </summary>
    Protected strDefaultValue As String = ""
    Protected strDescription As String
    Protected colEnumSelectList As IList = Nothing
    Protected strName As String
    Protected strValue As String
    Protected myValueType As IPropertyItem.PropertyValueType

    ''' <summary>
    ''' Every argument goes through its property setter, so the Nothing handling and color
    ''' normalization apply here too.
    ''' </summary>
    Sub New(ByVal name As String, ByVal defaultvalue As String, Optional ByVal description As String = "", Optional ByVal type As IPropertyItem.PropertyValueType = IPropertyItem.PropertyValueType.StringDirect, Optional ByVal enumselect As IList = Nothing)
        Me.Name = name
        Me.DefaultValue = defaultvalue
        Me.Description = description
        Me.ValueType = type
        Me.EnumSelectList = enumselect
        ' Value is assigned last because its setter reads ValueType. For a color item, the default
        ' is therefore normalized; assigning Value before ValueType would skip that.
        Me.Value = Me.DefaultValue
    End Sub


    Public Property DefaultValue As String Implements IPropertyItem.DefaultValue
        Get
            Return strDefaultValue
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = ""
            End If
            strDefaultValue = value
        End Set
    End Property

    Public Property Description As String Implements IPropertyItem.Description
        Get
            Return strDescription
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = ""
            End If
            strDescription = value
        End Set
    End Property

    Public Property EnumSelectList As IList Implements IPropertyItem.EnumSelectList
        Get
            Return colEnumSelectList
        End Get
        Set(ByVal value As IList)
            colEnumSelectList = value
        End Set
    End Property

    Public Property Name As String Implements IPropertyItem.Name
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    ''' <summary>
    ''' set value
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Value As String Implements IPropertyItem.Value
        Get
            Return strValue
        End Get
        Set(ByVal value As String)
            ' The type is checked only when a value is assigned. Changing ValueType later does not
            ' re-normalize a value that is already stored.
            If Me.ValueType = IPropertyItem.PropertyValueType.ColorPreviewDialog Then
                Try
                    ' Parsing and re-printing gives one canonical spelling, so "#ff0000" is stored
                    ' as "#FF0000".
                    value = ColorTranslator.ToHtml(ColorTranslator.FromHtml(value))
                Catch ex As Exception
                    ' Any string that FromHtml cannot parse is stored as white's HTML form instead
                    ' of raising an error.
                    value = ColorTranslator.ToHtml(Color.White)
                End Try
            End If
            strValue = value
        End Set
    End Property

    Public Property ValueType As IPropertyItem.PropertyValueType Implements IPropertyItem.ValueType
        Get
            Return myValueType
        End Get
        Set(ByVal value As IPropertyItem.PropertyValueType)
            myValueType = value
        End Set
    End Property


    ''' <summary>
    ''' Converts any string without touching the stored Value. It returns white when parsing throws,
    ''' which matches the setter's fallback.
    ''' </summary>
    Public Function ToColor(ByVal value As String) As System.Drawing.Color Implements IPropertyItem.ToColor
        Try
            Return ColorTranslator.FromHtml(value)
        Catch ex As Exception
            Return Color.White
        End Try
    End Function
    ''' <summary>
    ''' The reverse of ToColor; it falls back to white's HTML form if conversion throws.
    ''' </summary>
    Public Function FromColor(ByVal value As System.Drawing.Color) As String Implements IPropertyItem.FromColor
        Try
            Return ColorTranslator.ToHtml(value)
        Catch ex As Exception
            Return ColorTranslator.ToHtml(Color.White)
        End Try
    End Function
End Class
