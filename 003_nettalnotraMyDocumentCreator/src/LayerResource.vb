' Holds one variation of a layer: a VariationIndex value and six ImageResource slots, one
' resizable image and five fixed-size images. All six are created with the instance, so none
' starts as Nothing. Only VariationIndex is exposed through ApplyProperties; each image exposes
' its own items through ImageResource.ApplyProperties.
Imports System.Collections

<Serializable()> Public Class LayerResource
    Implements net.talnotra.MyDocumentCreator.IAppliedProperties

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Copies each image through the ImageResource copy constructor, giving the new entry
    ''' independent image settings; VariationIndex is copied as text.
    ''' </summary>
    Sub New(ByRef another As LayerResource)
        With another
            ResizableImage = New ImageResource(.ResizableImage)
            Pixel16Image = New ImageResource(.Pixel16Image)
            Pixel24Image = New ImageResource(.Pixel24Image)
            Pixel32Image = New ImageResource(.Pixel32Image)
            Pixel48Image = New ImageResource(.Pixel48Image)
            PixelVistaImage = New ImageResource(.PixelVistaImage)
            Me.VariationIndex = .VariationIndex
        End With
    End Sub

    Private propVariationIndex As Forms.IPropertyItem
    Private Sub initPropVariationIndex()
        ' Defaults to "0"; Layer.AddLayerResource overwrites it with the entry's list position.
        propVariationIndex = New Forms.PropertyItem("VariationIndex", _
            "0", _
            "バリエーションとして表示する場合、そのバリエーションのインデックス番号を設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property VariationIndex() As String
        Get
            If propVariationIndex Is Nothing Then initPropVariationIndex()
            Return propVariationIndex.Value
        End Get
        Set(ByVal value As String)
            If propVariationIndex Is Nothing Then initPropVariationIndex()
            propVariationIndex.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Each slot is filled at construction, so reading an image needs no Nothing check unless a
    ''' caller assigns Nothing to these public fields.
    ''' </summary>
    Public ResizableImage As New ImageResource
    Public Pixel16Image As New ImageResource
    Public Pixel24Image As New ImageResource
    Public Pixel32Image As New ImageResource
    Public Pixel48Image As New ImageResource
    Public PixelVistaImage As New ImageResource

#Region "Property List"
    ''' <summary>
    ''' Not serialized, so it is Nothing after deserialization and is rebuilt on the next
    ''' ApplyProperties.
    ''' </summary>
    <NonSerialized()> Private colCategory As Hashtable = Nothing
    Private Sub initCategory()
        colCategory = New Hashtable

        Dim category As ArrayList

        category = New ArrayList()
        With category
            If propVariationIndex Is Nothing Then initPropVariationIndex()
            .Add(propVariationIndex)
        End With
        colCategory.Add("定義", category)
    End Sub
    ''' <summary>
    ''' Adds only the VariationIndex item, under the definition category; the image slots are not
    ''' added here.
    ''' </summary>
    Public Sub ApplyProperties(ByRef propertylist As Forms.PropertyList) Implements IAppliedProperties.ApplyProperties
        If colCategory Is Nothing Then initCategory()

        Dim enmCategory As IEnumerator = colCategory.GetEnumerator
        Dim enmItem As IEnumerator
        Dim strCategory As String


        Do While enmCategory.MoveNext
            Dim entry As Collections.DictionaryEntry = enmCategory.Current
            strCategory = entry.Key
            enmItem = DirectCast(entry.Value, ArrayList).GetEnumerator()
            Do While enmItem.MoveNext
                propertylist.Add(DirectCast(enmItem.Current, Forms.IPropertyItem), strCategory)
            Loop
        Loop
    End Sub
#End Region
End Class
