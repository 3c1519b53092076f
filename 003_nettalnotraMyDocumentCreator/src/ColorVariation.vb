Imports net.talnotra.MyDocumentCreator.Forms

''' <summary>
''' Serializable, so the three PropertyItem fields persist; the category table is rebuilt instead
''' because it is marked NonSerialized.
''' </summary>
<Serializable()> Public Class ColorVariation
    Implements IAppliedProperties

    ''' <summary>
    ''' Each property is backed by an IPropertyItem that is created lazily with its default on the
    ''' first get or set, so the getters never hit a Nothing field.
    ''' </summary>
    Private propIndex As IPropertyItem = Nothing

    Private Sub initPropIndex()
        propIndex = New PropertyItem("Index", "0", _
        "バリエーションを識別するインデックス番号を設定します。", _
        IPropertyItem.PropertyValueType.StringDirect, Nothing)
    End Sub

    Public Property Index() As String
        Get
            If (propIndex Is Nothing) Then
                initPropIndex()
            End If
            Return propIndex.Value
        End Get
        Set(ByVal Value As String)
            If (propIndex Is Nothing) Then
                initPropIndex()
            End If
            propIndex.Value = Value
        End Set
    End Property

    Private propAdditionalName As IPropertyItem = Nothing

    Private Sub initPropAdditionalName()
        propAdditionalName = New PropertyItem("AdditionalName", "", _
        "バリエーション名を設定します。アイコン名をあわせてファイル名に使用されます。", _
        IPropertyItem.PropertyValueType.StringDirect, Nothing)
    End Sub

    Public Property AdditionalName() As String
        Get
            If (propAdditionalName Is Nothing) Then
                initPropAdditionalName()
            End If
            Return propAdditionalName.Value
        End Get
        Set(ByVal Value As String)
            If (propAdditionalName Is Nothing) Then
                initPropAdditionalName()
            End If
            propAdditionalName.Value = Value
        End Set
    End Property

    Private propAdditionFront As IPropertyItem

    Private Sub initPropAdditionFront()
        Dim enumselect As New ArrayList()
        enumselect.Add("False")
        enumselect.Add("True")

        ' The value is stored as the string "False" or "True" chosen from enumselect, and the
        ' default is the first entry, "False".
        propAdditionFront = New PropertyItem("AdditionFront", enumselect(0), _
            "バリエーション名をファイル名の前につけるか？を設定します。規定値 False では後ろにつけます。", _
            IPropertyItem.PropertyValueType.EnumSelect, enumselect)
    End Sub


    Public Property AdditionFront() As String
        Get
            If (propAdditionFront Is Nothing) Then
                initPropAdditionFront()
            End If
            Return propAdditionFront.Value
        End Get
        Set(ByVal Value As String)
            If (propAdditionFront Is Nothing) Then
                initPropAdditionFront()
            End If
            propAdditionFront.Value = Value
        End Set
    End Property

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Values are copied through the properties, so this instance gets its own PropertyItem objects
    ''' instead of sharing those of another instance.
    ''' </summary>
    Public Sub New(ByRef another As ColorVariation)
        With another
            Me.AdditionalName = .AdditionalName
            Me.AdditionFront = .AdditionFront
            Me.Index = .Index
        End With
    End Sub

    ''' <summary>
    ''' Maps a category name to its ordered list of items. Because it is NonSerialized, it is
    ''' Nothing after deserialization, and ApplyProperties rebuilds it from the serialized items.
    ''' </summary>
    <NonSerialized()> Private colCategory As Hashtable = Nothing

    Private Sub initCategory()
        colCategory = New Hashtable

        Dim category As New ArrayList()

        With category
            ' Items are created here as well, because ApplyProperties may run before any property
            ' has been read or written.
            If (Me.propIndex Is Nothing) Then initPropIndex()
            If (Me.propAdditionalName Is Nothing) Then initPropAdditionalName()
            If (Me.propAdditionFront Is Nothing) Then initPropAdditionFront()

            .Add(Me.propIndex)
            .Add(Me.propAdditionalName)
            .Add(Me.propAdditionFront)
        End With

        colCategory.Add(conCategoryDefinition, category)
    End Sub
    ''' <summary>
    ''' Passes the same IPropertyItem instances that back Index, AdditionalName and AdditionFront,
    ''' not copies. Each goes under its category name, in the order Index, AdditionalName,
    ''' AdditionFront.
    ''' </summary>
    Public Sub ApplyProperties(ByRef propertylist As Forms.PropertyList) Implements IAppliedProperties.ApplyProperties
        If (Me.colCategory Is Nothing) Then
            initCategory()
        End If
        Dim enmCategory As IEnumerator = Me.colCategory.GetEnumerator
        While enmCategory.MoveNext
            Dim current As DictionaryEntry = enmCategory.Current
            Dim category As String = CType(current.Key, String)
            Dim enmItem As IEnumerator = CType(current.Value, ArrayList).GetEnumerator
            While enmItem.MoveNext()
                propertylist.Add(CType(enmItem.Current, IPropertyItem), category)
            End While
        End While
    End Sub

    Private Const conCategoryDefinition As String = "定義"

End Class
