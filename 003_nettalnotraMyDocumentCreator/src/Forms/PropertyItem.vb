Namespace Forms
''' <summary>
''' Holds the name, value, default, description, value type and optional choice list of one editable
''' property.
''' </summary>
<Serializable()> Public Class PropertyItem
    Implements IPropertyItem

    ''' <summary>
    ''' ValueType is assigned before Value, so the starting value copied from DefaultValue already
    ''' passes through the color normalization in the Value setter.
    ''' </summary>
    Public Sub New( _
            ByVal name As String, _
            ByVal defaultvalue As String, _
            Optional ByVal description As String = "", _
            Optional ByVal type As IPropertyItem.PropertyValueType = IPropertyItem.PropertyValueType.StringDirect, _
            Optional ByVal enumselect As System.Collections.IList = Nothing _
    )
        Me.Name = name
        Me.DefaultValue = defaultvalue
        Me.Description = description
        Me.ValueType = type
        Me.EnumSelectList = enumselect

        Me.Value = Me.DefaultValue

    End Sub
    Protected strDefaultValue As String = ""
    Public Property DefaultValue() As String Implements IPropertyItem.DefaultValue
        Get
            Return strDefaultValue
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string here and in Description, so neither getter returns
            ' Nothing after the constructor runs; Name and Value have no such guard.
            If Value Is Nothing Then Value = ""
            strDefaultValue = Value
        End Set
    End Property

    Protected strDescription As String
    Public Property Description() As String Implements IPropertyItem.Description
        Get
            Return strDescription
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Value = ""
            strDescription = Value
        End Set
    End Property

    Protected colEnumSelectList As System.Collections.IList = Nothing
    Public Property EnumSelectList() As System.Collections.IList Implements IPropertyItem.EnumSelectList
        Get
            Return colEnumSelectList
        End Get
        Set(ByVal Value As System.Collections.IList)
            colEnumSelectList = Value
        End Set
    End Property

    Protected strName As String
    Public Property Name() As String Implements IPropertyItem.Name
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    Protected strValue As String
    Public Property Value() As String Implements IPropertyItem.Value
        Get
            Return strValue
        End Get
        Set(ByVal Value As String)
            ' Color values are round-tripped through ColorTranslator into one HTML form; for
            ' example, "#ff0000" is stored as "#FF0000". Anything that FromHtml cannot parse is
            ' replaced by the HTML form of white.
            If Me.ValueType = IPropertyItem.PropertyValueType.ColorPreviewDialog Then
                Try
                    Value = System.Drawing.ColorTranslator.ToHtml(System.Drawing.ColorTranslator.FromHtml(Value))
                Catch ex As Exception
                    Value = System.Drawing.ColorTranslator.ToHtml(Color.White)
                End Try
            End If

            strValue = Value
        End Set
    End Property

    Protected myValueType As IPropertyItem.PropertyValueType
    Public Property ValueType() As IPropertyItem.PropertyValueType Implements IPropertyItem.ValueType
        Get
            Return myValueType
        End Get
        Set(ByVal Value As IPropertyItem.PropertyValueType)
            myValueType = Value
        End Set
    End Property

    ''' <summary>
    ''' Parses an HTML color string and falls back to white when FromHtml throws.
    ''' </summary>
    Public Function ToColor(ByVal value As String) As System.Drawing.Color Implements IPropertyItem.ToColor
        Try
            Return System.Drawing.ColorTranslator.FromHtml(value)
        Catch ex As Exception
            Return Color.White
        End Try
    End Function

    ''' <summary>
    ''' The inverse of ToColor; the HTML form of white is returned if ToHtml throws.
    ''' </summary>
    Public Function FromColor(ByVal value As System.Drawing.Color) As String Implements IPropertyItem.FromColor
        Try
            Return System.Drawing.ColorTranslator.ToHtml(value)
        Catch ex As Exception
            Return System.Drawing.ColorTranslator.ToHtml(Color.White)
        End Try
    End Function

End Class
End Namespace
