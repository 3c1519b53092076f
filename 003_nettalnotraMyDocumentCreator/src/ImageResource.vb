' Holds the settings of one image: a file name and two sets of color-change options. One set is a
' simple switch with a target color, the other a full switch with alpha, red, green and blue
' percentages. Each value lives in a property item created on first use, which carries its name,
' default, help text and editor type, and each public String property reads or writes that item's
' Value. ApplyProperties files these same items under two categories into a property list, and
' GetToColor turns the stored color text into a Color.
Imports System.Collections

<Serializable()> Public Class ImageResource
    Implements net.talnotra.MyDocumentCreator.IAppliedProperties
    Sub New()

    End Sub
    ''' <summary>
    ''' Copies through the public setters, and each setter first creates this instance's own item,
    ''' so the copy shares no item with the source. The category table is rebuilt later from the
    ''' copy's own items. If another is Nothing, the With block throws NullReferenceException.
    ''' </summary>
    Sub New(ByRef another As ImageResource)
        With another
            Me.AlphaPercent = .AlphaPercent
            Me.BluePercent = .BluePercent
            Me.ColorChange = .ColorChange
            Me.FileName = .FileName
            Me.GreenPercent = .GreenPercent
            Me.RedPercent = .RedPercent
            Me.SimpleColorChange = .SimpleColorChange
            Me.ToColor = .ToColor
        End With
    End Sub

    ''' <summary>
    ''' Stays Nothing until the first get, set or category build. Every prop field here follows this
    ''' pattern, so a value that was never touched reads back as the default from its init routine.
    ''' </summary>
    Private propFileName As Forms.IPropertyItem
    Private Sub initPropFileName()
        ' The final argument is the list of allowed values; it is Nothing here because the file
        ' name is free text, unlike the EnumSelect items.
        propFileName = New Forms.PropertyItem("FileName", _
        "", _
        "ファイル名を指定します。Pixel??Imageはそのサイズ専用で使用され、指定しなければ、ResizableImageから自動的に作成されます。", _
        Forms.IPropertyItem.PropertyValueType.StringWithDialog, _
        Nothing)
    End Sub
    Public Property FileName() As String
        Get
            If propFileName Is Nothing Then initPropFileName()
            Return propFileName.Value
        End Get
        Set(ByVal value As String)
            If propFileName Is Nothing Then initPropFileName()
            propFileName.Value = value
        End Set
    End Property

    Private propSimpleColorChange As Forms.IPropertyItem
    Private Sub initPropSimpleColorChange()
        ' The choice list also supplies the default: enumselect(0) is "False", so simple color
        ' change starts off, and the property returns this as text rather than a Boolean.
        Dim enumselect As New ArrayList
        enumselect.Add("False")
        enumselect.Add("True")
        propSimpleColorChange = New Forms.PropertyItem("SimpleColorChange", _
            enumselect(0), _
            "シンプル色変換を行うか？を設定します。これは ColorChange の 色変換 を簡単にしたモノで、別に扱われます。両方を有効にした場合、色変換が優先されます。", _
            Forms.IPropertyItem.PropertyValueType.EnumSelect, _
            enumselect)
    End Sub
    Public Property SimpleColorChange() As String
        Get
            If propSimpleColorChange Is Nothing Then initPropSimpleColorChange()
            Return propSimpleColorChange.Value
        End Get
        Set(ByVal value As String)
            If propSimpleColorChange Is Nothing Then initPropSimpleColorChange()
            propSimpleColorChange.Value = value
        End Set
    End Property
    Private propToColor As Forms.IPropertyItem
    Private Sub initPropToColor()
        ' GetToColor converts this text to a Color, so a ToColor that was never set yields the
        ' conversion of "White".
        propToColor = New Forms.PropertyItem("ToColor", _
            "White", _
            "シンプル色変換を行う場合、「白色を何色に変換するか？」を設定します。", _
            Forms.IPropertyItem.PropertyValueType.ColorPreviewDialog, _
            Nothing)
    End Sub
    Public Property ToColor() As String
        Get
            If propToColor Is Nothing Then initPropToColor()
            Return propToColor.Value
        End Get
        Set(ByVal value As String)
            If propToColor Is Nothing Then initPropToColor()
            propToColor.Value = value
        End Set
    End Property

    Private propColorChange As Forms.IPropertyItem
    Private Sub initPropColorChange()
        ' Same False/True list as SimpleColorChange; index 0 makes the full color change off by
        ' default.
        Dim enumselect As New ArrayList
        enumselect.Add("False")
        enumselect.Add("True")
        propColorChange = New Forms.PropertyItem("ColorChange", _
            enumselect(0), _
            "色変換を行うか？を設定します。", _
            Forms.IPropertyItem.PropertyValueType.EnumSelect, _
            enumselect)
    End Sub
    Public Property ColorChange() As String
        Get
            If propColorChange Is Nothing Then initPropColorChange()
            Return propColorChange.Value
        End Get
        Set(ByVal value As String)
            If propColorChange Is Nothing Then initPropColorChange()
            propColorChange.Value = value
        End Set
    End Property
    Private propAlphaPercent As Forms.IPropertyItem
    Private Sub initPropAlphaPercent()
        ' Alpha, red, green and blue all default to "100" with direct text entry. Nothing here
        ' parses or range-checks them, so "150" or "abc" is stored as given.
        propAlphaPercent = New Forms.PropertyItem("AlphaPercent", _
            "100", _
            "色変換を行う場合、アルファ（不透明度）をパーセント値で設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property AlphaPercent() As String
        Get
            If propAlphaPercent Is Nothing Then initPropAlphaPercent()
            Return propAlphaPercent.Value
        End Get
        Set(ByVal value As String)
            If propAlphaPercent Is Nothing Then initPropAlphaPercent()
            propAlphaPercent.Value = value
        End Set
    End Property

    Private propRedPercent As Forms.IPropertyItem
    Private Sub initPropRedPercent()
        propRedPercent = New Forms.PropertyItem("RedPercent", _
            "100", _
            "色変換を行う場合、赤色をパーセント値で設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property RedPercent() As String
        Get
            If propRedPercent Is Nothing Then initPropRedPercent()
            Return propRedPercent.Value
        End Get
        Set(ByVal value As String)
            If propRedPercent Is Nothing Then initPropRedPercent()
            propRedPercent.Value = value
        End Set
    End Property

    Private propGreenPercent As Forms.IPropertyItem
    Private Sub initPropGreenPercent()
        propGreenPercent = New Forms.PropertyItem("GreenPercent", _
            "100", _
            "色変換を行う場合、緑色をパーセント値で設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property GreenPercent() As String
        Get
            If propGreenPercent Is Nothing Then initPropGreenPercent()
            Return propGreenPercent.Value
        End Get
        Set(ByVal value As String)
            If propGreenPercent Is Nothing Then initPropGreenPercent()
            propGreenPercent.Value = value
        End Set
    End Property

    Private propBluePercent As Forms.IPropertyItem
    Private Sub initPropBluePercent()
        propBluePercent = New Forms.PropertyItem("BluePercent", _
            "100", _
            "色変換を行う場合、青色をパーセント値で設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property BluePercent() As String
        Get
            If propBluePercent Is Nothing Then initPropBluePercent()
            Return propBluePercent.Value
        End Get
        Set(ByVal value As String)
            If propBluePercent Is Nothing Then initPropBluePercent()
            propBluePercent.Value = value
        End Set
    End Property


#Region "Property List"
    ''' <summary>
    ''' Maps a category name to an ArrayList of items. Because it is NonSerialized, it is Nothing
    ''' after binary deserialization, and ApplyProperties rebuilds it.
    ''' </summary>
    <NonSerialized()> Private colCategory As Hashtable = Nothing
    ''' <summary>
    ''' Creates any missing item before adding it, so the lists hold only live objects. The Add
    ''' order inside each list is the order in which the items reach the property list.
    ''' </summary>
    Private Sub initCategory()
        colCategory = New Hashtable

        Dim category As ArrayList

        category = New ArrayList()
        With category
            If propFileName Is Nothing Then initPropFileName()
            .Add(propFileName)
        End With
        colCategory.Add("定義", category)


        category = New ArrayList()
        With category
            If propSimpleColorChange Is Nothing Then initPropSimpleColorChange()
            If propToColor Is Nothing Then initPropToColor()
            .Add(propSimpleColorChange)
            .Add(propToColor)
            If propColorChange Is Nothing Then initPropColorChange()
            If propAlphaPercent Is Nothing Then initPropAlphaPercent()
            If propRedPercent Is Nothing Then initPropRedPercent()
            If propGreenPercent Is Nothing Then initPropGreenPercent()
            If propBluePercent Is Nothing Then initPropBluePercent()
            .Add(propColorChange)
            .Add(propAlphaPercent)
            .Add(propRedPercent)
            .Add(propGreenPercent)
            .Add(propBluePercent)
        End With
        colCategory.Add("表示", category)
    End Sub
    Public Sub ApplyProperties(ByRef propertylist As Forms.PropertyList) Implements IAppliedProperties.ApplyProperties
        If colCategory Is Nothing Then initCategory()

        ' Hashtable enumeration order is unspecified, so the two categories may arrive in either
        ' order. The table is built once and reused on later calls.
        Dim enmCategory As IEnumerator = colCategory.GetEnumerator
        Dim enmItem As IEnumerator
        Dim strCategory As String


        Do While enmCategory.MoveNext
            Dim entry As Collections.DictionaryEntry = enmCategory.Current
            strCategory = entry.Key
            enmItem = DirectCast(entry.Value, ArrayList).GetEnumerator()
            Do While enmItem.MoveNext
                ' Passes the item objects held in the prop fields themselves, not copies, with the
                ' key of the category they were filed under.
                propertylist.Add(DirectCast(enmItem.Current, Forms.IPropertyItem), strCategory)
            Loop
        Loop
    End Sub
#End Region

#Region "Usecase Tool"
    ''' <summary>
    ''' Delegates to the item's own ToColor method, applied to its current Value.
    ''' </summary>
    Function GetToColor() As Drawing.Color
        If propToColor Is Nothing Then initPropToColor()
        Return propToColor.ToColor(propToColor.Value)
    End Function
#End Region
End Class
