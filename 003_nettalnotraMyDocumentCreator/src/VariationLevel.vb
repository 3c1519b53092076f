' Holds one variation level: a Level string kept in a lazily created property item, plus a list of
' ColorVariation objects. The property item and its category table are built on first use, so a
' freshly deserialized instance rebuilds them when Level or ApplyProperties is first touched.
' ApplyProperties hands every item to a PropertyList under its category name.
Imports System.Collections
Imports net.talnotra.MyDocumentCreator.Forms

<Serializable()> _
Public Class VariationLevel
    Implements IAppliedProperties

#Region "Member Variables"
    ''' <summary>
    ''' Created on first access with a default value of "1".
    ''' </summary>
    Private propLevel As IPropertyItem = Nothing

    ''' <summary>
    ''' Serialized to XML as ColorVariation elements inside the array element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItem("ColorVariation", GetType(ColorVariation))> _
    Public ColorVariations As New ArrayList
    ''' <summary>
    ''' Excluded from binary serialization and rebuilt by initCategory when first needed.
    ''' </summary>
    <NonSerialized()> Private colCategory As Hashtable = Nothing
#End Region

#Region "Constructors"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies Level and builds a new ColorVariation from each entry of the other list, so the two
    ''' instances do not share the list.
    ''' </summary>
    Public Sub New(ByRef another As VariationLevel)
        With another
            Me.Level = .Level
            Dim enmVariation As IEnumerator = .ColorVariations.GetEnumerator()
            While enmVariation.MoveNext()
                Me.ColorVariations.Add(New ColorVariation(CType(enmVariation.Current, ColorVariation)))
            End While
        End With
    End Sub
#End Region

#Region "Init Properties"
    Private Sub initPropLevel()
        propLevel = New PropertyItem("Level", "1", "バリエーションレベルを指定します。0 はバリエーションなし = 常に表示 に予約されています。", IPropertyItem.PropertyValueType.StringDirect, Nothing)
    End Sub

#End Region

#Region "Properties"
    Public Property Level() As String
        Get
            If propLevel Is Nothing Then
                initPropLevel()
            End If
            Return propLevel.Value
        End Get
        Set(ByVal Value As String)
            If propLevel Is Nothing Then
                initPropLevel()
            End If
            propLevel.Value = Value
        End Set
    End Property

#End Region

#Region "Properties - Category"
    Private Sub initCategory()
        colCategory = New Hashtable()
        Dim category As New ArrayList()
        With category
            If propLevel Is Nothing Then
                initPropLevel()
            End If
            .Add(propLevel)
        End With
        colCategory.Add("定義", category)

    End Sub

#End Region

#Region "Public Methods"
    Public Sub ApplyProperties(ByRef propertylist As PropertyList) Implements IAppliedProperties.ApplyProperties
        If colCategory Is Nothing Then
            initCategory()
        End If

        Dim ec As IEnumerator = colCategory.GetEnumerator()
        Dim de As DictionaryEntry
        Dim str As String
        Dim eArry As IEnumerator

        While ec.MoveNext()
            de = CType(ec.Current, DictionaryEntry)
            str = CType(de.Key, String)
            eArry = CType(de.Value, ArrayList).GetEnumerator()
            While eArry.MoveNext()
                propertylist.Add(CType(eArry.Current, IPropertyItem), str)
            End While
        End While
    End Sub

    Public Function AddColorVariation() As ColorVariation
        Dim cval As New ColorVariation()
        ' The new Index is the count before adding: with three existing entries it becomes "3";
        ' the overload below leaves the given object's Index unchanged.
        Dim lastidx As Integer = ColorVariations.Count

        cval.Index = CStr(lastidx)

        ColorVariations.Add(cval)
        Return cval
    End Function

    Public Function AddColorVariation(ByRef newcolorv As ColorVariation) As ColorVariation
        ColorVariations.Add(newcolorv)
        Return newcolorv
    End Function
#End Region

End Class
