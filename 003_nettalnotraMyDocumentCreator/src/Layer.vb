' Describes one layer: its stacking position, the variation level at which it shows, and an
' ordered list of LayerResource entries. ZOrder and VariationLevel use the same lazily created
' property items as the other classes. ApplyProperties exposes both under a single category, and
' the AddLayerResource functions append entries to LayerResources.
Imports System.Collections

<Serializable()> Public Class Layer
    Implements net.talnotra.MyDocumentCreator.IAppliedProperties

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Makes a deep copy: the two values go through the setters into fresh items, and each
    ''' LayerResource is copied by its own copy constructor, so changing the copy's resources leaves
    ''' the source untouched. The loop assumes every element of LayerResources is a LayerResource.
    ''' </summary>
    Sub New(ByRef another As Layer)
        With another
            Me.ZOrder = .ZOrder
            Me.VariationLevel = .VariationLevel
            Dim lyrres As LayerResource
            Dim enmres As IEnumerator = .LayerResources.GetEnumerator
            Do While enmres.MoveNext
                lyrres = enmres.Current
                Me.LayerResources.Add(New LayerResource(lyrres))
            Loop
        End With
    End Sub
    Private propZOrder As Forms.IPropertyItem = Nothing
    Private Sub initPropZOrder()
        ' ZOrder and VariationLevel are stored as text defaulting to "0"; nothing here converts
        ' them to numbers.
        propZOrder = New Forms.PropertyItem("ZOrder", _
            "0", _
            "表示順を指定します。数字が小さいものが下に表示され、順に上に重ねられるレイヤとなります。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property ZOrder() As String
        Get
            If propZOrder Is Nothing Then initPropZOrder()
            Return propZOrder.Value
        End Get
        Set(ByVal value As String)
            If propZOrder Is Nothing Then initPropZOrder()
            propZOrder.Value = value
        End Set
    End Property

    Private propVariationLevel As Forms.IPropertyItem
    Private Sub initPropVariationLevel()
        propVariationLevel = New Forms.PropertyItem("VariationLevel", _
            "0", _
            "常に表示する場合は0を、バリエーションとして表示する場合はそのバリエーションレベルを設定します。", _
            Forms.IPropertyItem.PropertyValueType.StringDirect, _
            Nothing)
    End Sub
    Public Property VariationLevel() As String
        Get
            If propVariationLevel Is Nothing Then initPropVariationLevel()
            Return propVariationLevel.Value
        End Get
        Set(ByVal value As String)
            If propVariationLevel Is Nothing Then initPropVariationLevel()
            propVariationLevel.Value = value
        End Set
    End Property
    ''' <summary>
    ''' For XML serialization the ArrayList is written as an array whose elements are named
    ''' LayerResource. Because the list is untyped, it relies on callers adding only LayerResource
    ''' objects.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem("LayerResource", GetType(LayerResource))> _
    Public LayerResources As New ArrayList

#Region "Property List"
    <NonSerialized()> Private colCategory As Hashtable = Nothing
    Private Sub initCategory()
        colCategory = New Hashtable

        Dim category As ArrayList
        category = New ArrayList()
        With category
            If propZOrder Is Nothing Then initPropZOrder()
            If propVariationLevel Is Nothing Then initPropVariationLevel()
            .Add(propZOrder)
            .Add(propVariationLevel)
        End With
        colCategory.Add("定義", category)
    End Sub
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

#Region "Usecase Tool"
    ''' <summary>
    ''' Numbers the new entry by the list size before adding it, so on an empty list the first entry
    ''' gets VariationIndex "0" and the next gets "1". Entries added through the other overload keep
    ''' whatever VariationIndex they already carry.
    ''' </summary>
    Function AddLayerResource() As LayerResource
        Dim newres As New LayerResource
        newres.VariationIndex = LayerResources.Count
        LayerResources.Add(newres)
        Return newres
    End Function
    ''' <summary>
    ''' Appends an existing entry as is, without renumbering, and returns the same reference.
    ''' </summary>
    Function AddLayerResource(ByRef newlayerres As LayerResource)
        LayerResources.Add(newlayerres)
        Return newlayerres
    End Function
#End Region
End Class
