''' <summary>
''' Holds one serializable project: name and version strings kept in property-grid items, the lists
''' of variation levels and layers, and a set of Boolean output flags. The two property items are
''' NonSerialized and created lazily, so Name, Version and ApplyProperties each rebuild them when a
''' freshly constructed or deserialized object has them as Nothing. ApplyProperties hands the very
''' items that back Name and Version to a property list under the category "定義". AddVariationLevel
''' and AddLayer append to the untyped ArrayLists, and their parameterless overloads number the new
''' entry from the current count.
''' </summary>
<Serializable()> _
Public Class Project
  Implements IAppliedProperties

  <NonSerialized()> Private propName As Forms.IPropertyItem = Nothing
  ''' <summary>
  ''' アイコン名
  ''' </summary>
  Public Property Name() As String
    Get
      ' Creating the item on first access also covers a loaded object, whose non-serialized item
      ' field starts as Nothing.
      If Me.propName Is Nothing Then Me.initPropName()
      Return Me.propName.Value
    End Get
    Set(ByVal Value As String)
      If Me.propName Is Nothing Then Me.initPropName()
      Me.propName.Value = Value
    End Set
  End Property
  ''' <summary>
  ''' Runs only while propName is Nothing, so an existing item and the value it holds are never
  ''' replaced.
  ''' </summary>
  Private Sub initPropName()
    Me.propName = New Forms.PropertyItem( _
      "Name", _
      "NewIcon", _
      "アイコン名を指定します。バリエーション名をあわせて、ファイル名に使用されます。", _
      Forms.IPropertyItem.PropertyValueType.StringDirect, _
      Nothing _
    )

  End Sub

  <NonSerialized()> Private propVersion As Forms.IPropertyItem = Nothing
  ''' <summary>
  ''' ビルドバージョン
  ''' </summary>
  Public Property Version() As String
    Get
      If Me.propVersion Is Nothing Then Me.initPropVersion()
      Return Me.propVersion.Value
    End Get
    Set(ByVal Value As String)
      If Me.propVersion Is Nothing Then Me.initPropVersion()
      Me.propVersion.Value = Value
    End Set
  End Property
  Private Sub initPropVersion()
    Me.propVersion = New Forms.PropertyItem( _
      "Version", _
      "0", _
      "ビルドバージョンを指定します。ビルド先のフォルダ名に使用されます。出力したファイルには影響しません。", _
      Forms.IPropertyItem.PropertyValueType.StringDirect, _
      Nothing _
    )

  End Sub

  ''' <summary>
  ''' XmlArrayItem gives each element of the untyped ArrayList its element name and tells the XML
  ''' serializer which type to write and read back.
  ''' </summary>
  <System.Xml.Serialization.XmlArrayItem("VariationLevel", GetType(VariationLevel))> _
  Public VariationLevels As New ArrayList
  <System.Xml.Serialization.XmlArrayItem("Layer", GetType(Layer))> _
  Public Layers As New ArrayList

  ''' <summary>
  ''' These flags are plain public fields, so unlike the property items they travel with the
  ''' serialized object.
  ''' </summary>
  Public Pixel16 As Boolean = True
  Public Pixel24 As Boolean = True
  Public Pixel32 As Boolean = True
  Public Pixel48 As Boolean = True
  Public PixelVista As Boolean = True
  Public Color256 As Boolean = True

  Public PngIntroduction As Boolean = False
  Public PngPixel64 As Boolean = False
  Public PngPixel128 As Boolean = False
  Public PngIcon As Boolean = False

  Public FineThumbnail As Boolean = True

  Public VistaPng As Boolean = False

  <NonSerialized()> Private colCategory As Hashtable = Nothing

  Private Sub initCategory()
    Me.colCategory = New Hashtable

    Dim category As New ArrayList
    With category
      ' Forcing the items into existence makes the category list share the same objects that Name
      ' and Version read and write.
      If Me.propName Is Nothing Then Me.initPropName()
      If Me.propVersion Is Nothing Then Me.initPropVersion()
      .Add(Me.propName)
      .Add(Me.propVersion)
    End With
    Me.colCategory.Add("定義", category)

  End Sub

  ''' <summary>
  ''' プロパティグリッドに設定する値をプロパティグリッドに設定する
  ''' </summary>
  Public Sub ApplyProperties(ByRef propertylist As Forms.PropertyList) Implements IAppliedProperties.ApplyProperties

    ' The category table is built once per object and reused on later calls.
    If Me.colCategory Is Nothing Then Me.initCategory()

    ' Hashtable enumeration order is not defined, so with more categories their order in the list
    ' would not be fixed.
    Dim CategoryEnumerator As IEnumerator = Me.colCategory.GetEnumerator
    Dim PropertyItemEnumerator As IEnumerator
    Dim CategoryString As String
    Do While CategoryEnumerator.MoveNext
      With CType(CategoryEnumerator.Current, DictionaryEntry)
        CategoryString = CType(.Key, String)
        PropertyItemEnumerator = CType(.Value, ArrayList).GetEnumerator
        Do While PropertyItemEnumerator.MoveNext
          propertylist.Add( _
            CType(PropertyItemEnumerator.Current, Forms.IPropertyItem), _
            CategoryString _
          )
        Loop
      End With
    Loop

  End Sub

  ''' <summary>
  ''' Both are NonSerialized, so a loaded project has RootFolder as Nothing and IsRebuild as False
  ''' until set again.
  ''' </summary>
  <NonSerialized()> Friend RootFolder As String
  <NonSerialized()> Friend IsRebuild As Boolean = False

  Public Function AddVariationLevel() As VariationLevel

    Dim NewLevel As New VariationLevel
    Dim LevelNumber As Integer = Me.VariationLevels.Count
    ' Levels are numbered from 1 as strings; with two levels already present the new one gets "3".
    NewLevel.Level = CStr(LevelNumber + 1)

    Me.VariationLevels.Add(NewLevel)

    Return NewLevel

  End Function
  ''' <summary>
  ''' Appends the given level as is, without renumbering or checking for duplicates.
  ''' </summary>
  Public Function AddVariationLevel(ByRef newvlevel As VariationLevel) As VariationLevel

    Me.VariationLevels.Add(newvlevel)

    Return newvlevel

  End Function

  Public Function AddLayer() As Layer

    Dim NewLayer As New Layer
    Dim LayerNumber As Integer = Me.Layers.Count
    ' Z-order is numbered from 0; with two layers already present the new layer gets "2".
    NewLayer.ZOrder = CStr(LayerNumber)

    Me.Layers.Add(NewLayer)

    Return NewLayer

  End Function
  Public Function AddLayer(ByRef newlayer As Layer) As Layer

    Me.Layers.Add(newlayer)

    Return newlayer

  End Function

End Class
