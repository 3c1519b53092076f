' Draws a two-column name/value grid of IPropertyItem objects entirely in PropertyList_Paint,
' optionally grouped under collapsible category headers, and edits the selected value through
' overlaid controls: a text box, plus a dialog button, drop-down or color swatch depending on the
' item's ValueType. Items live in colItem and also in either colOthersItem or a per-category
' ArrayList in colCategory. refreshViewItem flattens these into colViewItem, the row list that
' painting, hit testing, keyboard navigation and selection all index into. intSelectedIndex and
' intViewIndex are positions in colViewItem, so any change to items or collapse state must be
' followed by refreshViewItem before those indices are used again. SelectItemIndex opens the
' editor and records itemEdit. DoneTextBoxEdit writes the text back, raises ValueChanged and hides
' the editors, and it runs before anything that moves or rebuilds rows.
Imports net.talnotra.ThemeControl
Imports net.talnotra.AutoComplete

Public Class PropertyList
    Inherits System.Windows.Forms.UserControl

#Region "フィールド"
#Region "Property List フィールド"
    ''' <summary>
    ''' Autocomplete bound to txtEdit's window handle. Its suggestion list is replaced each time an
    ''' EnumSelect or color row is opened.
    ''' </summary>
    Protected myAutoComp As ManuallyAutoComplete
    ''' <summary>
    ''' True only while myAutoComp has been switched on with Apply(True), so DoneTextBoxEdit
    ''' switches it off only when it is actually on.
    ''' </summary>
    Protected blnAutoComp As Boolean = False
    ''' <summary>
    ''' Color names offered as autocomplete suggestions when a ColorPreviewDialog row is edited and
    ''' ColorNameAutoComplete is True.
    ''' </summary>
    Protected colColorName As ArrayList
#End Region
#End Region

#Region "コントロールリソース"
#Region "コントロールイベント"
    ''' <summary>
    ''' selecteditem is the colViewItem entry: an IPropertyItem, a category header string, or
    ''' Nothing when no row is selected.
    ''' </summary>
    Public Event SelectIndexChanged(ByVal sender As Object, ByVal selecteditem As Object)
    ''' <summary>
    ''' Raised for StringWithDialog rows. value and cancel are ByRef, so the handler returns the new
    ''' text through value and can veto the change through cancel.
    ''' </summary>
    Public Event ShowDialog(ByVal sender As Object, ByVal item As IPropertyItem, ByRef value As String, ByRef cancel As Boolean)
    ''' <summary>
    ''' Raised by DoneTextBoxEdit after item.Value has already been assigned, so handlers read the
    ''' new value from the item.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object, ByVal item As IPropertyItem)
#End Region
#Region "コントロール初期化"
    ''' <summary>
    ''' Must run after InitializeComponent, because it reads txtEdit.Handle and positions
    ''' picSplitArea. UserPaint with double buffering is set because the whole surface, including
    ''' every row, is drawn by PropertyList_Paint rather than by child controls.
    ''' </summary>
    Protected Overridable Sub InitializeFunction()
        ' Reading Handle forces txtEdit's window to exist, which is why this cannot come before
        ' InitializeComponent.
        myAutoComp = New ManuallyAutoComplete(Me.txtEdit.Handle)
        Me.myAutoComp.Options = ManuallyAutoComplete.AutoCompleteOptions.SuggestAppend

        InitializeColorName()

        InitializeSplitArea()

        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can replace the suggestion list. The same list object is handed
    ''' to myAutoComp on every color edit.
    ''' </summary>
    Protected Overridable Sub InitializeColorName()
        colColorName = New ArrayList()

        colColorName.Add("AliceBlue")
        colColorName.Add("AntiqueWhite")
        colColorName.Add("Aqua")
        colColorName.Add("Aquamarine")
        colColorName.Add("Azure")
        colColorName.Add("Beige")
        colColorName.Add("Bisque")
        colColorName.Add("Black")
        colColorName.Add("BlanchedAlmond")
        colColorName.Add("Blue")
        colColorName.Add("BlueViolet")
        colColorName.Add("Brown")
        colColorName.Add("BurlyWood")
        colColorName.Add("CadetBlue")
        colColorName.Add("Chartreuse")
        colColorName.Add("Chocolate")
        colColorName.Add("Coral")
        colColorName.Add("CornflowerBlue")
        colColorName.Add("Cornsilk")
        colColorName.Add("Crimson")
        colColorName.Add("Cyan")
        colColorName.Add("DarkBlue")
        colColorName.Add("DarkCyan")
        colColorName.Add("DarkGoldenrod")
        colColorName.Add("DarkGray")
        colColorName.Add("DarkGreen")
        colColorName.Add("DarkKhaki")
        colColorName.Add("DarkMagenta")
        colColorName.Add("DarkOliveGreen")
        colColorName.Add("DarkOrange")
        colColorName.Add("DarkOrchid")
        colColorName.Add("DarkRed")
        colColorName.Add("DarkSalmon")
        colColorName.Add("DarkSeaGreen")
        colColorName.Add("DarkSlateBlue")
        colColorName.Add("DarkSlateGray")
        colColorName.Add("DarkTurquoise")
        colColorName.Add("DarkViolet")
        colColorName.Add("DeepPink")
        colColorName.Add("DeepSkyBlue")
        colColorName.Add("DimGray")
        colColorName.Add("DodgerBlue")
        colColorName.Add("Firebrick")
        colColorName.Add("FloralWhite")
        colColorName.Add("ForestGreen")
        colColorName.Add("Fuchsia")
        colColorName.Add("Gainsboro")
        colColorName.Add("GhostWhite")
        colColorName.Add("Gold")
        colColorName.Add("Goldenrod")
        colColorName.Add("Gray")
        colColorName.Add("Green")
        colColorName.Add("GreenYellow")
        colColorName.Add("Honeydew")
        colColorName.Add("HotPink")
        colColorName.Add("IndianRed")
        colColorName.Add("Indigo")
        colColorName.Add("Ivory")
        colColorName.Add("Khaki")
        colColorName.Add("Lavender")
        colColorName.Add("LavenderBlush")
        colColorName.Add("LawnGreen")
        colColorName.Add("LemonChiffon")
        colColorName.Add("LightBlue")
        colColorName.Add("LightCoral")
        colColorName.Add("LightCyan")
        colColorName.Add("LightGoldenrodYellow")
        colColorName.Add("LightGray")
        colColorName.Add("LightGreen")
        colColorName.Add("LightPink")
        colColorName.Add("LightSalmon")
        colColorName.Add("LightSeaGreen")
        colColorName.Add("LightSkyBlue")
        colColorName.Add("LightSlateGray")
        colColorName.Add("LightSteelBlue")
        colColorName.Add("LightYellow")
        colColorName.Add("Lime")
        colColorName.Add("LimeGreen")
        colColorName.Add("Linen")
        colColorName.Add("Magenta")
        colColorName.Add("MediumAquamarine")
        colColorName.Add("MediumBlue")
        colColorName.Add("MediumOrchid")
        colColorName.Add("MediumPurple")
        colColorName.Add("MediumSeaGreen")
        colColorName.Add("MediumSlateBlue")
        colColorName.Add("MediumSpringGreen")
        colColorName.Add("MediumTurquoise")
        colColorName.Add("MediumVioletRed")
        colColorName.Add("MidnightBlue")
        colColorName.Add("MintCream")
        colColorName.Add("MistyRose")
        colColorName.Add("Moccasin")
        colColorName.Add("NavajoWhite")
        colColorName.Add("Navy")
        colColorName.Add("OldLace")
        colColorName.Add("Olive")
        colColorName.Add("OliveDrab")
        colColorName.Add("Orange")
        colColorName.Add("OrangeRed")
        colColorName.Add("Orchid")
        colColorName.Add("PaleGoldenrod")
        colColorName.Add("PaleGreen")
        colColorName.Add("PaleTurquoise")
        colColorName.Add("PaleVioletRed")
        colColorName.Add("PapayaWhip")
        colColorName.Add("PeachPuff")
        colColorName.Add("Peru")
        colColorName.Add("Pink")
        colColorName.Add("Plum")
        colColorName.Add("PowderBlue")
        colColorName.Add("Purple")
        colColorName.Add("Red")
        colColorName.Add("RosyBrown")
        colColorName.Add("RoyalBlue")
        colColorName.Add("SaddleBrown")
        colColorName.Add("Salmon")
        colColorName.Add("SandyBrown")
        colColorName.Add("SeaGreen")
        colColorName.Add("SeaShell")
        colColorName.Add("Sienna")
        colColorName.Add("Silver")
        colColorName.Add("SkyBlue")
        colColorName.Add("SlateBlue")
        colColorName.Add("SlateGray")
        colColorName.Add("Snow")
        colColorName.Add("SpringGreen")
        colColorName.Add("SteelBlue")
        colColorName.Add("Tan")
        colColorName.Add("Teal")
        colColorName.Add("Thistle")
        colColorName.Add("Tomato")
        colColorName.Add("Transparent")
        colColorName.Add("Turquoise")
        colColorName.Add("Violet")
        colColorName.Add("Wheat")
        colColorName.Add("White")
        colColorName.Add("WhiteSmoke")
        colColorName.Add("Yellow")
        colColorName.Add("YellowGreen")
    End Sub

    ''' <summary>
    ''' Puts the splitter hit area just right of the name column: 1 border pixel, plus intNameWidth,
    ''' plus the 14-pixel glyph column. With the default 80 this is 1 + 80 + 14 = 95, one pixel left
    ''' of the divider line that Paint draws at 2 + 80 + 14 = 96.
    ''' </summary>
    Protected Overridable Sub InitializeSplitArea()
        Dim pos As Integer = 1 + intNameWidth
        pos += GlyphSpaceWidth
        Me.picSplitArea.Left = pos
    End Sub
#End Region
#End Region

#Region "ユーザーコントロール基礎コード"
    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Depends on the designer-created controls, so it follows InitializeComponent.
        InitializeFunction()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub
#End Region

#Region "公開メソッド(表示項目設定)"
    ''' <summary>
    ''' Adding an item that colItem already contains does nothing. An item with no category goes to
    ''' the group titled strOthersCategoryName. A new category starts expanded (closed = False),
    ''' while a category that already has a closed entry keeps its saved state.
    ''' </summary>
    Public Overridable Sub Add(ByVal item As IPropertyItem, Optional ByVal category As String = Nothing)
        If colItem.Contains(item) = True Then
            Exit Sub
        End If

        colItem.Add(item)

        If category Is Nothing Then
            colOthersItem.Add(item)
        Else
            If colCategory.ContainsKey(category) = False Then
                colCategory.Add(category, New ArrayList)
            End If

            If colCategoryClose.ContainsKey(category) = False Then
                colCategoryClose.Add(category, False)
            End If

            CType(colCategory.Item(category), ArrayList).Add(item)
        End If

        ' Rebuilds the rows so the new item and its header appear, then repaints.
        refreshViewItem()

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Looks in the uncategorized group first, then stops at the first category list that holds the
    ''' item. An emptied category list stays in colCategory, but refreshViewItem skips empty lists,
    ''' so its header disappears from the view.
    ''' </summary>
    Public Overridable Sub Remove(ByVal item As IPropertyItem)
        If colItem.Contains(item) = False Then
            Exit Sub
        End If

        colItem.Remove(item)

        If colOthersItem.Contains(item) = True Then
            colOthersItem.Remove(item)
        Else
            Dim col As ArrayList
            Dim etr As DictionaryEntry

            Dim enu As IEnumerator
            enu = colCategory.GetEnumerator
            Do While enu.MoveNext
                etr = CType(enu.Current, DictionaryEntry)
                col = CType(etr.Value, ArrayList)
                If col.Contains(item) = True Then
                    col.Remove(item)
                    Exit Do
                End If
                col = Nothing
            Loop
        End If

        refreshViewItem()

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Commits any open edit before the data is dropped. It then clears the selection to none (-1)
    ''' and scrolls back to the top row.
    ''' </summary>
    Public Overridable Sub Clear()
        DoneTextBoxEdit(True)

        intSelectedIndex = -1

        intViewIndex = 0

        ' colCategoryClose and blnOthersClose are not reset, so a category added again after Clear
        ' keeps its last collapsed state.
        colItem.Clear()
        colCategory.Clear()
        colOthersItem.Clear()

        refreshViewItem()

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Enumerates every item in the order it was added, regardless of category or collapse state.
    ''' </summary>
    Public Overridable Function GetEnumerator() As IEnumerator
        Return colItem.GetEnumerator
    End Function

    ''' <summary>
    ''' A Nothing or unknown category name falls back to the uncategorized items. Any exception
    ''' yields Nothing instead of an enumerator, so callers have to check the result.
    ''' </summary>
    Public Overridable Function GetEnumerator(ByVal category As String) As IEnumerator
        Try
            If category Is Nothing Then
                Return colOthersItem.GetEnumerator
            End If
            If colCategory.ContainsKey(category) = True Then
                Return CType(colCategory.Item(category), ArrayList).GetEnumerator()
            End If
            Return colOthersItem.GetEnumerator()
        Catch ex As Exception
            'ハンドルしないエラーは掴んで返す
            Return Nothing
        End Try
    End Function
#End Region

#Region "公開プロパティ(表示設定)"
    ''' <summary>
    ''' Backing field for CategoryClassification. refreshViewItem and Paint read it to choose
    ''' between grouped rows with a glyph column and a flat list.
    ''' </summary>
    Protected blnCategoryClass As Boolean = True
    <System.ComponentModel.Category("表示"), System.ComponentModel.Description("カテゴリ分類表示をするか？を設定・取得します。"), System.ComponentModel.DefaultValue(GetType(Boolean), "True")> _
    Public Overridable Property CategoryClassification() As Boolean
        Get
            Return blnCategoryClass
        End Get
        Set(ByVal Value As Boolean)
            ' Commits the open edit first, because switching modes rebuilds the rows the editor is
            ' positioned over.
            DoneTextBoxEdit(True)

            Dim selectitem As IPropertyItem = Nothing

            ' Only a property row is carried across the switch. Header rows do not exist in flat
            ' mode, so a selected header is not kept.
            If (0 <= intSelectedIndex) AndAlso (intSelectedIndex < colViewItem.Count) Then
                Dim obj As Object
                obj = colViewItem.Item(intSelectedIndex)
                If obj Is Nothing = False AndAlso TypeOf obj Is IPropertyItem Then
                    selectitem = CType(obj, IPropertyItem)
                End If
            End If

            intSelectedIndex = -1

            intViewIndex = 0

            blnCategoryClass = Value

            refreshViewItem()

            If (selectitem Is Nothing) = False Then
                ' The remembered item is looked up again in the new row list. If it now sits in a
                ' collapsed category it has no row, and the selection is cleared.
                If colViewItem.Contains(selectitem) = True Then
                    intSelectedIndex = colViewItem.IndexOf(selectitem)
                Else
                    selectitem = Nothing
                End If
                ' Scrolls so the restored row is inside the visible page.
                AdjustViewIndex()
            End If
            Me.Refresh()

            ' Raised on every assignment, even when the mode does not change, with the restored
            ' item or Nothing.
            RaiseEvent SelectIndexChanged(Me, selectitem)

        End Set
    End Property

    ''' <summary>
    ''' Used both for grid lines and for the background fill of category header rows.
    ''' </summary>
    Protected colorGrid As System.Drawing.Color = Color.LightGray
    <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "LightGray"), System.ComponentModel.Category("表示"), System.ComponentModel.Description("グリッド線と、カテゴリ分類タイトルの背景の色を設定・取得します。")> _
    Public Overridable Property GridColor() As System.Drawing.Color
        Get
            Return colorGrid
        End Get
        Set(ByVal Value As System.Drawing.Color)
            colorGrid = Value
            Me.Refresh()
        End Set
    End Property

    Protected colorCategoryTitle As System.Drawing.Color = Color.Black
    <System.ComponentModel.Category("表示"), System.ComponentModel.Description("カテゴリ分類タイトルの文字色を設定・取得します。"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Black")> _
    Public Overridable Property CategoryTitleColor() As System.Drawing.Color
        Get
            Return colorCategoryTitle
        End Get
        Set(ByVal Value As System.Drawing.Color)
            colorCategoryTitle = Value
        End Set
    End Property

    Protected colorBorder As System.Drawing.Color = SystemColors.ActiveCaption
    <System.ComponentModel.Category("表示"), System.ComponentModel.Description("コントロールの境界線の色を設定・取得します。"), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "ActiveCaption")> _
    Public Overridable Property BorderColor() As System.Drawing.Color
        Get
            Return colorBorder
        End Get
        Set(ByVal Value As System.Drawing.Color)
            colorBorder = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Width of the name text area only, without the 14-pixel glyph column. NameWidth adds the
    ''' glyph column, so the default reads back as 80 + 14 = 94, matching the DefaultValue
    ''' attribute.
    ''' </summary>
    Protected intNameWidth As Integer = 80
    <System.ComponentModel.DefaultValue(GetType(Integer), "94"), System.ComponentModel.Category("表示"), System.ComponentModel.Description("項目名表示幅を設定・取得します。カテゴリ展開用のグリフ表示範囲、ダイアログ表示ボタンやカラーサンプルを見えなくするサイズには設定出来ません。")> _
    Public Property NameWidth() As Integer
        Get
            Return intNameWidth + GlyphSpaceWidth
        End Get
        Set(ByVal Value As Integer)
            ' Value includes the glyph column. Anything leaving less than 10 pixels of name area
            ' sets intNameWidth to 10 and skips the upper clamp.
            If Value - GlyphSpaceWidth < 10 Then
                intNameWidth = 10
                GoTo setvalueend
            End If
            Dim fullRightW As Integer
            ' Space reserved to the right of the name column: the splitter bar, the dialog button,
            ' the 24-pixel color swatch and the scroll bar.
            fullRightW = Me.picSplit.Width + Me.btnDialog.Width + 24 + Me.vscrollMain.Width
            ' Upper clamp. For example, with Width 300 and fullRightW 60, a request of 280 becomes
            ' 300 - 1 - 60 = 239, giving intNameWidth 239 - 14 = 225.
            If Me.Width - 1 - fullRightW < Value Then
                Value = Me.Width - 1 - fullRightW
            End If
            intNameWidth = Value - GlyphSpaceWidth
            ' Repeats the minimum check because the upper clamp can push the value below it on a
            ' very narrow control.
            If Value - GlyphSpaceWidth < 10 Then
                intNameWidth = 10
            End If

' Both paths move the splitter hit area to the new column edge and repaint.
setvalueend:

            InitializeSplitArea()

            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Read by SelectItemIndex when a ColorPreviewDialog row is opened.
    ''' </summary>
    Private blnColorNameAutoComplete As Boolean = True
    <System.ComponentModel.DefaultValue(GetType(Boolean), "True"), System.ComponentModel.Category("動作"), System.ComponentModel.Description("項目の値が ColorPreviewDialog の時、色名のオートコンプリート機能を使用するか？を設定・取得します。")> _
    Public Property ColorNameAutoComplete() As Boolean
        Get
            Return blnColorNameAutoComplete
        End Get
        Set(ByVal Value As Boolean)
            blnColorNameAutoComplete = Value
        End Set
    End Property
#End Region

#Region "コントロール標準プロパティのオーバーライド"
    ''' <summary>
    ''' Enter and the arrow keys are claimed as input keys so they reach PropertyList_KeyDown
    ''' instead of being used for dialog focus navigation. Other keys keep the base behavior.
    ''' </summary>
    Protected Overloads Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Enter, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    ''' <summary>
    ''' txtEdit follows the control font so edited text matches the painted text. Paint re-measures
    ''' the line height from the font on every repaint.
    ''' </summary>
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
            Me.txtEdit.Font = Value
            Me.Refresh()
        End Set
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
            Me.txtEdit.ForeColor = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Only the editor text box follows. Paint reads BackColor directly for the background fill.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> _
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
            Me.txtEdit.BackColor = Value
        End Set
    End Property
#End Region

#Region "Protected変数"
    ''' <summary>
    ''' Every item, in insertion order. It answers duplicate checks and is the row source in flat
    ''' mode.
    ''' </summary>
    Protected colItem As New ArrayList
    ''' <summary>
    ''' Category name to ArrayList of items. Headers appear in Hashtable enumeration order, not in
    ''' the order categories were added.
    ''' </summary>
    Protected colCategory As New Hashtable
    Protected colOthersItem As New ArrayList
    ''' <summary>
    ''' Header label for uncategorized items. Mouse and key handlers treat any header string not
    ''' found in colCategory as this group.
    ''' </summary>
    Protected strOthersCategoryName As String = "その他"
    ''' <summary>
    ''' Category name to Boolean, where True means collapsed. Add creates an entry for every key it
    ''' adds to colCategory, which refreshViewItem relies on.
    ''' </summary>
    Protected colCategoryClose As New Hashtable
    Protected blnOthersClose As Boolean
    ''' <summary>
    ''' The displayed rows, each either an IPropertyItem or a header string. It starts as Nothing,
    ''' so Paint builds it lazily.
    ''' </summary>
    Protected colViewItem As ArrayList = Nothing
    ''' <summary>
    ''' Row index drawn at the top of the control. It is kept in step with vscrollMain.Value.
    ''' </summary>
    Protected intViewIndex As Integer = 0
    ''' <summary>
    ''' Row index of the selection, where -1 means none.
    ''' </summary>
    Protected intSelectedIndex As Integer = 0
    ''' <summary>
    ''' Item currently open in the editor controls. Nothing means no edit is pending.
    ''' </summary>
    Protected itemEdit As IPropertyItem = Nothing
    Protected Const GlyphSpaceWidth As Integer = 14
    ''' <summary>
    ''' Set only in Paint. Hit testing, paging and editor placement divide by or multiply with it,
    ''' so they depend on a paint having happened.
    ''' </summary>
    Protected intLineHeight As Integer
    ''' <summary>
    ''' Cleared while Paint writes vscrollMain.Value, so vscrollMain_ValueChanged ignores that
    ''' programmatic change.
    ''' </summary>
    Protected blnValueChangeEnable As Boolean = True
#End Region

#Region "Gragic 用メソッド・プロパティ"
    ''' <summary>
    ''' In grouped mode the uncategorized group comes first if it has items, followed by each
    ''' non-empty category. Each header is followed by its items unless that group is collapsed.
    ''' Example: uncategorized {A} open and category "X" {B, C} collapsed give the rows "その他", A,
    ''' "X". Flat mode is a copy of colItem with no headers.
    ''' </summary>
    Protected Overridable Sub refreshViewItem()
        If blnCategoryClass = True Then
            colViewItem = New ArrayList
            If colOthersItem.Count > 0 Then
                colViewItem.Add(strOthersCategoryName)
                If blnOthersClose = False Then
                    Dim en As IEnumerator = colOthersItem.GetEnumerator()
                    Do While en.MoveNext()
                        colViewItem.Add(en.Current)
                    Loop
                End If
            End If
            Dim etr As DictionaryEntry
            Dim enu As IEnumerator = colCategory.GetEnumerator()
            Do While enu.MoveNext
                etr = DirectCast(enu.Current, DictionaryEntry)
                If CType(etr.Value, ArrayList).Count > 0 Then
                    colViewItem.Add(etr.Key)
                    If CType(colCategoryClose.Item(etr.Key), Boolean) = False Then
                        Dim en As IEnumerator = CType(etr.Value, ArrayList).GetEnumerator()
                        Do While en.MoveNext()
                            colViewItem.Add(en.Current)
                        Loop
                    End If
                End If
            Loop
        Else
            colViewItem = New ArrayList(colItem)
        End If
    End Sub

    ''' <summary>
    ''' Draws the expand/collapse glyphs. A ThemeChanged event triggers a repaint so the glyphs
    ''' match the new theme.
    ''' </summary>
    Protected WithEvents myThemePaint As ThemeControlPaint = New ThemeControlPaint()
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the background, draws the border and clips drawing to the inside of the border. It
    ''' then measures the line height, decides whether the scroll bar is needed and draws only the
    ''' rows from intViewIndex onward that fit.
    ''' </summary>
    Protected Overridable Sub PropertyList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        With e.Graphics
            .FillRectangle(New SolidBrush(Me.BackColor), New Rectangle(0, 0, Me.Width, Me.Height))
            .DrawRectangle(New Pen(Me.colorBorder), New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
            .Clip = New Region(New Rectangle(1, 1, Me.Width - 2, Me.Height - 2))
            If colViewItem Is Nothing Then Me.refreshViewItem()

            Dim intItemCount As Integer = colViewItem.Count
            Dim blnSumOverRange As Boolean = False

            ' Line height is the font height of "I" plus 3 pixels, converted to Integer by
            ' rounding. For example, 13.8 + 3 = 16.8 becomes 17.
            Me.intLineHeight = CType(.MeasureString("I", Font).Height + 3, Integer)
            ' Counts the full rows that fit inside the border. A nonzero remainder means a partial
            ' extra row is drawn at the bottom. Example: height 210 with 20-pixel lines gives 10
            ' full rows plus a partial one.
            Dim intRowCount As Integer = (Me.Height - 2) \ Me.intLineHeight
            If (Me.Height - 2) Mod Me.intLineHeight Then blnSumOverRange = True 'not first line start
            Dim intWidth As Integer = Me.Width - 2
            Dim intDrawCount As Integer

            Dim intLine As Integer

            ' The scroll bar appears only when there are more rows than full lines. Maximum =
            ' count - 1 with LargeChange = rows lets the thumb span one page. A stale intViewIndex
            ' past Maximum is pulled back.
            If intRowCount < intItemCount Then
                With Me.vscrollMain
                    .Visible = True
                    intWidth -= .Width
                    .Minimum = 0
                    .Maximum = intItemCount - 1
                    .LargeChange = intRowCount
                    If intViewIndex > .Maximum Then intViewIndex = .Maximum
                End With
                intDrawCount = intRowCount
                If blnSumOverRange = True Then intDrawCount += 1
            Else
                Me.vscrollMain.Visible = False
                intDrawCount = intItemCount
                Me.intViewIndex = 0
            End If

            ' Setting Value would otherwise run vscrollMain_ValueChanged, which commits the edit
            ' and repaints from inside this paint.
            blnValueChangeEnable = False
            Me.vscrollMain.Value = intViewIndex
            blnValueChangeEnable = True

            Dim penG As New Pen(Me.colorGrid)
            Dim brsFg As New SolidBrush(Me.ForeColor)
            Dim brsG As New SolidBrush(Me.colorGrid)
            Dim brsCategoryTitle As New SolidBrush(Me.colorCategoryTitle)

            Dim blnDrawD As Boolean = False
            Dim strfEllipsis As New StringFormat(StringFormatFlags.NoWrap)
            strfEllipsis.Trimming = StringTrimming.EllipsisCharacter
            Dim strfEllipsisPath As New StringFormat(StringFormatFlags.NoWrap)
            strfEllipsisPath.Trimming = StringTrimming.EllipsisPath

            For intLine = 0 To intDrawCount - 1
                ' Stops at the last row, for example when the extra partial row has nothing to
                ' show.
                If intLine + Me.intViewIndex > Me.colViewItem.Count - 1 Then Exit For
                '線付加
                If Me.blnCategoryClass = True Then
                    ' In grouped mode the grid starts at x = 15, leaving the glyph column
                    ' undivided.
                    .DrawRectangle(penG, New Rectangle(15, 1 + intLine * Me.intLineHeight, intWidth - 1 - GlyphSpaceWidth, Me.intLineHeight))
                Else
                    .DrawRectangle(penG, New Rectangle(1, 1 + intLine * Me.intLineHeight, intWidth - 1, Me.intLineHeight))
                End If

                Dim itm As Object = Me.colViewItem.Item(intLine + Me.intViewIndex)
                If TypeOf itm Is IPropertyItem Then
                    Dim pi As IPropertyItem = CType(itm, IPropertyItem)
                    '項目名(左寄)
                    Dim rctN As RectangleF
                    If Me.blnCategoryClass Then
                        rctN = New RectangleF(16, intLine * Me.intLineHeight + 3, Me.intNameWidth, Me.intLineHeight - 3)
                    Else
                        rctN = New RectangleF(2, intLine * Me.intLineHeight + 3, GlyphSpaceWidth + Me.intNameWidth, Me.intLineHeight - 3)
                    End If
                    Dim rctBg As RectangleF
                    ' Only the name cell of the selected property row is highlighted. The value
                    ' cell is left to the editor controls.
                    If intLine + Me.intViewIndex = intSelectedIndex Then
                        If Me.blnCategoryClass Then
                            rctBg = New RectangleF(16, intLine * Me.intLineHeight + 2, Me.intNameWidth, Me.intLineHeight - 1)
                        Else
                            rctBg = New RectangleF(2, intLine * Me.intLineHeight + 2, GlyphSpaceWidth + Me.intNameWidth, Me.intLineHeight - 1)
                        End If
                        .FillRectangle(New SolidBrush(SystemColors.Highlight), rctBg)
                        .DrawString(pi.Name, Me.Font, New SolidBrush(SystemColors.HighlightText), rctN, strfEllipsis)
                    Else
                        .DrawString(pi.Name, Me.Font, brsFg, rctN, strfEllipsis)
                    End If
                    ' Vertical divider at 2 + intNameWidth + 14, the same edge SelectItemIndex
                    ' uses to place the editor.
                    .DrawLine(penG, 2 + intNameWidth + GlyphSpaceWidth, 1 + intLine * Me.intLineHeight, 2 + intNameWidth + GlyphSpaceWidth, 1 + (intLine + 1) * Me.intLineHeight)
                    '値(右寄)
                    Dim rct As RectangleF
                    ' Color rows reserve 24 pixels for a swatch filled with ToColor(Value) and
                    ' shift the value text right by the same amount.
                    If pi.ValueType = IPropertyItem.PropertyValueType.ColorPreviewDialog Then
                        Dim colw As Integer = 24
                        rct = New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth + colw, intLine * Me.intLineHeight + 3, intWidth - intNameWidth - GlyphSpaceWidth - colw, Me.intLineHeight - 3)
                        .FillRectangle(New SolidBrush(pi.ToColor(pi.Value)), New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth, intLine * Me.intLineHeight + 3, colw, Me.intLineHeight - 3))
                        .DrawRectangle(New Pen(Color.Black), New Rectangle(2 + intNameWidth + 2 + GlyphSpaceWidth, intLine * Me.intLineHeight + 3, colw - 1, Me.intLineHeight - 3 - 1))
                    Else
                        rct = New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth, intLine * Me.intLineHeight + 3, intWidth - intNameWidth - GlyphSpaceWidth, Me.intLineHeight - 3)
                    End If
                    ' Path-style trimming keeps the end of a long value visible.
                    .DrawString(pi.Value, Me.Font, brsFg, rct, strfEllipsisPath)

                    ' blnDrawD is True only when the previous drawn row was a header. It makes
                    ' consecutive headers get a white separator line.
                    blnDrawD = False
                Else
                    '項目名(中央)
                    .FillRectangle(brsG, New Rectangle(15, 1 + intLine * Me.intLineHeight, intWidth - 1 - GlyphSpaceWidth, Me.intLineHeight))
                    If blnDrawD = True Then
                        .DrawLine(New Pen(Color.White), 16, 1 + intLine * Me.intLineHeight, intWidth - 1, 1 + intLine * Me.intLineHeight)
                    End If
                    blnDrawD = True
                    Try
                        Dim blnOpened As Boolean
                        'オープン情報
                        If Me.colCategory.ContainsKey(itm.ToString()) = True Then
                            blnOpened = Not CType(Me.colCategoryClose.Item(itm.ToString), Boolean)
                        Else
                            blnOpened = Me.blnOthersClose = False
                        End If
                        Me.myThemePaint.DrawTreeviewGlyph(e.Graphics, New Point(4, 1 + intLine * Me.intLineHeight + 2), blnOpened)
                        Dim rct As New RectangleF(16, intLine * Me.intLineHeight + 3, intWidth - GlyphSpaceWidth, Me.intLineHeight - 3)
                        .DrawString(itm.ToString(), Me.Font, brsCategoryTitle, rct, strfEllipsis)

                        ' A selected header is marked with a focus rectangle around its measured
                        ' text instead of a highlight fill.
                        If intLine + intViewIndex = Me.intSelectedIndex Then
                            Dim szi As SizeF = .MeasureString(itm.ToString(), Me.Font, rct.Size, strfEllipsis)
                            ControlPaint.DrawFocusRectangle(e.Graphics, New Rectangle(rct.X, rct.Y, szi.Width, szi.Height))
                        End If
                    Catch ex As Exception
                        'ハンドルしないエラーは掴んでおく
                    End Try


                End If
            Next
        End With
    End Sub
#End Region

#Region "項目選択"
    ''' <summary>
    ''' Converts a y coordinate to a row: (y - 1) \ intLineHeight + intViewIndex. Example: y = 45
    ''' with 20-pixel lines and intViewIndex 3 gives 2 + 3 = 5. It returns -1 below the last row.
    ''' </summary>
    Protected Overridable Function GetMouseOnIndex(ByVal y As Integer) As Integer
        Dim res As Integer
        Dim lnNumber As Integer = (y - 1) \ Me.intLineHeight
        res = Me.intViewIndex + lnNumber
        If res > Me.colViewItem.Count - 1 Then
            res = -1
        End If
        Return res
    End Function

    ''' <summary>
    ''' Always reopens the editor for a property row, but raises SelectIndexChanged only when the
    ''' index changes and is in range. AdjustViewIndex runs first, so the editor's y = (index -
    ''' intViewIndex) * intLineHeight + 3 uses the scrolled position. A header row opens no editor.
    ''' </summary>
    Protected Overridable Sub SelectItemIndex(ByVal index As Integer)
        Dim blnEvent As Boolean = False
        If Me.intSelectedIndex <> index Then
            blnEvent = True
        End If
        Me.intSelectedIndex = index
        AdjustViewIndex()
        Me.Refresh()

        If Me.intSelectedIndex >= 0 Then
            ' An index past the last row (for example 0 with no rows) exits without opening an
            ' editor or raising the event.
            If colViewItem.Count <= intSelectedIndex Then
                Exit Sub
            End If
            Dim obj As Object
            Dim item As IPropertyItem
            obj = colViewItem.Item(intSelectedIndex)
            If TypeOf (obj) Is IPropertyItem Then
                item = CType(obj, IPropertyItem)
                Me.itemEdit = item
                With item

                    Select Case .ValueType
                        Case IPropertyItem.PropertyValueType.StringDirect
                            ' The text box starts 6 pixels right of the name column, just past the
                            ' divider.
                            Me.txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 3)
                            Me.ResizeEditTextBox()
                            Me.txtEdit.Text = .Value
                            Me.txtEdit.Visible = True
                            Me.txtEdit.SelectAll()
                            Me.txtEdit.Focus()
                        Case IPropertyItem.PropertyValueType.StringWithDialog
                            Dim scw As Integer = 0
                            If Me.vscrollMain.Visible = True Then
                                scw = Me.vscrollMain.Width
                            End If
                            ' The button hugs the right edge and moves left by the scroll bar
                            ' width when the bar is shown.
                            Me.btnDialog.Location = New Point(Me.Width - 1 - Me.btnDialog.Width - scw, (index - intViewIndex) * intLineHeight + 2)
                            Me.btnDialog.Visible = True
                            Me.txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 3)
                            Me.ResizeEditTextBox()
                            Me.txtEdit.Text = .Value
                            Me.txtEdit.Visible = True

                            Me.txtEdit.SelectAll()
                            Me.txtEdit.Focus()
                        Case IPropertyItem.PropertyValueType.EnumSelect
                            Me.cmbSelect.Items.Clear()
                            ' Fills the hidden combo and the autocomplete list from
                            ' EnumSelectList. The entry equal to the current Value is preselected.
                            Dim en As IEnumerator = Me.itemEdit.EnumSelectList.GetEnumerator()
                            Dim cnt As Integer = 0
                            Dim arry As New ArrayList
                            Do While en.MoveNext()
                                Me.cmbSelect.Items.Add(en.Current)
                                arry.Add(en.Current)
                                If en.Current = Me.itemEdit.Value Then
                                    Me.cmbSelect.SelectedIndex = cnt
                                End If
                                cnt += 1
                            Loop
                            Me.myAutoComp.SetListCustom(arry)
                            Me.myAutoComp.Apply(True)
                            Me.blnAutoComp = True
                            Dim scw As Integer = 0
                            If Me.vscrollMain.Visible = True Then
                                scw = Me.vscrollMain.Width
                            End If
                            ' Only the drop-down panel is shown at the right edge. The text box
                            ' stays the editing surface.
                            Me.pnlDropDown.Location = New Point(Me.Width - 1 - Me.pnlDropDown.Width - scw, (index - intViewIndex) * intLineHeight + 2)
                            Me.pnlDropDown.Visible = True
                            Me.txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 3)
                            Me.ResizeEditTextBox()
                            Me.txtEdit.Text = .Value
                            Me.txtEdit.Visible = True

                            Me.txtEdit.SelectAll()
                            Me.txtEdit.Focus()
                        Case IPropertyItem.PropertyValueType.ColorPreviewDialog
                            Dim scw As Integer = 0
                            If Me.vscrollMain.Visible = True Then
                                scw = Me.vscrollMain.Width
                            End If
                            Me.btnDialog.Location = New Point(Me.Width - 1 - Me.btnDialog.Width - scw, (index - intViewIndex) * intLineHeight + 2)
                            Me.btnDialog.Visible = True

                            If Me.blnColorNameAutoComplete = True Then
                                Me.myAutoComp.SetListCustom(Me.colColorName)
                                Me.myAutoComp.Apply(True)
                                Me.blnAutoComp = True
                            End If

                            ' Shifted an extra 24 pixels so the text starts after the color
                            ' swatch.
                            Me.txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4 + 24, (index - intViewIndex) * intLineHeight + 3)
                            Me.ResizeEditTextBox()
                            Me.txtEdit.Text = .Value
                            Me.txtEdit.Visible = True

                            Me.txtEdit.SelectAll()
                            Me.txtEdit.Focus()

                            ' picColor covers the painted swatch so a color chosen in the dialog
                            ' shows before the value is committed.
                            Me.picColor.Location = New Point(2 + intNameWidth + 2 + GlyphSpaceWidth, (index - intViewIndex) * intLineHeight + 3)
                            Me.picColor.Size = New System.Drawing.Size(24, Me.intLineHeight - 3)
                            Me.picColor.BackColor = item.ToColor(item.Value)
                            Me.picColor.Visible = True
                    End Select

                End With
            End If

            If blnEvent = True Then
                RaiseEvent SelectIndexChanged(Me, obj)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Commits the open edit before anything moves. Clicking a header toggles its collapse state
    ''' and rebuilds the rows before the selection is applied to the clicked index.
    ''' </summary>
    Protected Overridable Sub PropertyList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Me.DoneTextBoxEdit()
        Dim pos As Integer = GetMouseOnIndex(e.Y)
        If pos >= 0 Then

            If (TypeOf (colViewItem.Item(pos)) Is IPropertyItem) = False Then
                Dim strName As String = CType(colViewItem.Item(pos), String)
                If Me.colCategory.ContainsKey(strName) Then
                    Me.colCategoryClose.Item(strName) = Not CType(Me.colCategoryClose.Item(strName), Boolean)
                Else
                    Me.blnOthersClose = Not Me.blnOthersClose
                End If
                refreshViewItem()
            End If

            SelectItemIndex(pos)
        End If
    End Sub

#End Region

#Region "編集テキストボックス・コントロール"
    ''' <summary>
    ''' Shift+Enter opens the dialog when the button is showing. Enter commits, and Escape hides the
    ''' editor without writing back. Up and Down step the combo selection while the drop-down is
    ''' shown, and a step past either end throws and is ignored.
    ''' </summary>
    Protected Overridable Sub txtEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If e.Shift = True Then
                    If Me.btnDialog.Visible = True Then
                        Me.btnDialog_Click(Me.btnDialog, New EventArgs)
                        e.Handled = True
                    End If
                Else
                    DoneTextBoxEdit()
                End If
            Case Keys.Escape
                DoneTextBoxEdit(False)
            Case Keys.Up
                'select items.
                If Me.pnlDropDown.Visible = True Then
                    Try
                        Me.cmbSelect.SelectedIndex = Me.cmbSelect.SelectedIndex - 1
                    Catch ex As Exception
                        'ハンドルしないエラーは掴んでおく
                    End Try
                End If
            Case Keys.Down
                'select items.
                If Me.pnlDropDown.Visible = True Then
                    Try
                        Me.cmbSelect.SelectedIndex = Me.cmbSelect.SelectedIndex + 1
                    Catch ex As Exception
                        'ハンドルしないエラーは掴んでおく
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' On a header row, Enter, Right, Left or Space toggles collapse. On a property row they open
    ''' the editor. Navigation keys only move the selection and never open an editor.
    ''' </summary>
    Protected Overridable Sub PropertyList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Right, Keys.Left, Keys.Space
                If intSelectedIndex >= 0 Then
                    If colViewItem.Count <= intSelectedIndex Then
                        Exit Sub
                    End If
                    If (TypeOf (colViewItem.Item(intSelectedIndex)) Is IPropertyItem) = False Then
                        Dim strName As String = CType(colViewItem.Item(intSelectedIndex), String)
                        If Me.colCategory.ContainsKey(strName) Then
                            Me.colCategoryClose.Item(strName) = Not CType(Me.colCategoryClose.Item(strName), Boolean)
                        Else
                            Me.blnOthersClose = Not Me.blnOthersClose
                        End If
                        refreshViewItem()
                        Me.Refresh()
                    Else
                        Me.SelectItemIndex(intSelectedIndex)
                    End If
                End If

            Case Keys.Up, Keys.Down, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown
                Select Case e.KeyCode
                    Case Keys.Up
                        ' Up and Down are not range-checked here. AdjustViewIndex turns anything
                        ' negative into -1 and clamps indices past the end to the last row.
                        intSelectedIndex -= 1
                    Case Keys.Down
                        intSelectedIndex += 1
                    Case Keys.PageUp
                        ' A page is the number of full rows, the same count Paint uses.
                        intSelectedIndex -= (Me.Height - 2) \ intLineHeight
                        If intSelectedIndex < 0 Then intSelectedIndex = 0
                    Case Keys.PageDown
                        intSelectedIndex += (Me.Height - 2) \ intLineHeight
                        If intSelectedIndex > colViewItem.Count - 1 Then
                            intSelectedIndex = colViewItem.Count - 1
                        End If
                    Case Keys.Home
                        intSelectedIndex = 0
                    Case Keys.End
                        intSelectedIndex = colViewItem.Count - 1
                End Select

                AdjustViewIndex()
                Me.Refresh()

                ' The event receives Nothing when the selection has moved off the rows, such as
                ' pressing Up from the first row.
                If 0 <= intSelectedIndex AndAlso intSelectedIndex < colViewItem.Count Then
                    RaiseEvent SelectIndexChanged(Me, colViewItem.Item(intSelectedIndex))
                Else
                    RaiseEvent SelectIndexChanged(Me, Nothing)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Keeps the selected row inside the visible page by moving intViewIndex. With no items it does
    ''' nothing. Example: 10 full rows, view at 0 and selection 12 give view 12 - 10 + 1 = 3, so the
    ''' selection becomes the bottom full row.
    ''' </summary>
    Protected Overridable Sub AdjustViewIndex()
        If Me.colItem.Count = 0 Then
            Exit Sub
        End If

        If intSelectedIndex < 0 Then
            intSelectedIndex = -1
        ElseIf intSelectedIndex < intViewIndex Then
            intViewIndex = intSelectedIndex
        Else
            'PageDown 対応の記述
            If intSelectedIndex >= Me.colViewItem.Count Then
                intSelectedIndex = Me.colViewItem.Count - 1
            End If

            Dim intRowCount As Integer = (Me.Height - 2) \ intLineHeight
            If intViewIndex + intRowCount <= intSelectedIndex Then
                intViewIndex = intSelectedIndex - intRowCount + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes back only when the text differs from Value. EnumSelect text that is not in
    ''' EnumSelectList is dropped without notice. Whatever the outcome, all editor controls are
    ''' hidden and focus returns to the control, so it is also used simply to close the editor.
    ''' </summary>
    Protected Overridable Sub DoneTextBoxEdit(Optional ByVal Commit As Boolean = True)
        If Me.itemEdit Is Nothing = False Then
            If Commit = True Then
                If itemEdit.Value <> Me.txtEdit.Text Then

                    'Value Check
                    Dim blnCheck As Boolean = True
                    Select Case Me.itemEdit.ValueType
                        Case IPropertyItem.PropertyValueType.EnumSelect
                            If Me.itemEdit.EnumSelectList.Contains(Me.txtEdit.Text) = True Then
                                blnCheck = True
                            Else
                                blnCheck = False
                            End If
                    End Select
                    If blnCheck = True Then
                        Me.itemEdit.Value = Me.txtEdit.Text
                        RaiseEvent ValueChanged(Me, itemEdit)
                    End If
                End If
            End If
        End If
        Me.itemEdit = Nothing

        Me.txtEdit.Visible = False
        If Me.blnAutoComp = True Then
            Me.myAutoComp.Apply(False)
            Me.blnAutoComp = False
        End If
        Me.btnDialog.Visible = False
        Me.pnlDropDown.Visible = False
        Me.picColor.Visible = False

        Me.Focus()
    End Sub

    Protected Overridable Sub btnDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDialog.Click
        If Me.itemEdit Is Nothing = False Then
            Select Case itemEdit.ValueType
                Case IPropertyItem.PropertyValueType.StringWithDialog
                    Dim strv As String = Me.txtEdit.Text
                    Dim blnCancel As Boolean = False
                    ' The handler fills value by reference, starting from the text box contents.
                    ' Unless it sets cancel, value replaces the text box contents, and the item itself changes only when the edit is
                    ' committed.
                    RaiseEvent ShowDialog(Me, Me.itemEdit, strv, blnCancel)
                    If Not blnCancel Then Me.txtEdit.Text = strv
                    Me.txtEdit.Focus()
                Case IPropertyItem.PropertyValueType.ColorPreviewDialog
                    ' The dialog starts from the item's stored Value, not from unsaved text. On OK
                    ' the text box and swatch change, and the item changes only when the edit is
                    ' committed.
                    Me.myColorDialog.Color = Me.itemEdit.ToColor(Me.itemEdit.Value)
                    If Me.myColorDialog.ShowDialog() = DialogResult.OK Then
                        Me.txtEdit.Text = Me.itemEdit.FromColor(Me.myColorDialog.Color)
                        Me.picColor.BackColor = Me.myColorDialog.Color
                        Me.picColor.Visible = True
                    End If
                    Me.txtEdit.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen entry into the text box, which DoneTextBoxEdit later validates and
    ''' commits.
    ''' </summary>
    Protected Overridable Sub cmbSelect_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSelect.SelectedValueChanged
        Me.txtEdit.Text = CType(sender, ComboBox).Text
        Me.txtEdit.Focus()
    End Sub

    ''' <summary>
    ''' Moves one row per wheel event whatever the delta size. Scrolling down stops once the last
    ''' page is reached, when Value + LargeChange - 1 reaches Maximum. Changing Value runs
    ''' vscrollMain_ValueChanged, which commits the edit and updates intViewIndex.
    ''' </summary>
    Private Sub PropertyList_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        On Error Resume Next
        If Me.vscrollMain.Visible = True Then
            If e.Delta < 0 Then
                If Me.vscrollMain.Value + Me.vscrollMain.LargeChange - 1 < Me.vscrollMain.Maximum Then
                    Me.vscrollMain.Value += 1
                End If
            Else
                If Me.vscrollMain.Value > 0 Then Me.vscrollMain.Value -= 1
            End If
        End If
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Assigning NameWidth to itself reapplies the width clamp against the new control width and
    ''' moves the splitter. The editor is then resized to match.
    ''' </summary>
    Protected Overridable Sub PropertyList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.NameWidth = Me.NameWidth
        Me.ResizeEditTextBox()
    End Sub

    ''' <summary>
    ''' Ignores changes made by Paint. A user scroll commits the open edit, because the editor would
    ''' no longer sit over its row.
    ''' </summary>
    Protected Overridable Sub vscrollMain_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscrollMain.ValueChanged
        If blnValueChangeEnable = False Then
            Exit Sub
        End If
        DoneTextBoxEdit(True)
        intViewIndex = CType(sender, VScrollBar).Value
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Hands focus back to the control so keys keep reaching PropertyList_KeyDown.
    ''' </summary>
    Protected Overridable Sub vscrollMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscrollMain.GotFocus
        Me.Focus()
    End Sub

    ''' <summary>
    ''' The text box gets the width right of the name column, minus padding, the scroll bar and any
    ''' button or swatch its value type shows. Example: Width 300, intNameWidth 80, no scroll bar
    ''' and StringDirect give 300 - 2 - 14 - 80 - 6 = 198 pixels.
    ''' </summary>
    Protected Overridable Sub ResizeEditTextBox()
        Dim scW As Integer = 0
        If Me.vscrollMain.Visible = True Then
            scW = Me.vscrollMain.Width
        End If
        Me.btnDialog.Location = New Point(Me.Width - 1 - Me.btnDialog.Width - scW, Me.btnDialog.Top)
        Me.btnDialog.Height = Me.intLineHeight - 1
        'if editable type then...
        If Me.itemEdit Is Nothing Then
            Me.txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - Me.intNameWidth - 6 - scW, Me.intLineHeight - 4)
        Else
            Select Case Me.itemEdit.ValueType
                Case IPropertyItem.PropertyValueType.StringDirect
                    Me.txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - Me.intNameWidth - 6 - scW, Me.intLineHeight - 4)
                Case IPropertyItem.PropertyValueType.StringWithDialog, IPropertyItem.PropertyValueType.EnumSelect
                    Me.txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - Me.intNameWidth - 5 - scW - Me.btnDialog.Width, Me.intLineHeight - 4)
                Case IPropertyItem.PropertyValueType.ColorPreviewDialog
                    Me.txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - Me.intNameWidth - 6 - scW - 24 - Me.btnDialog.Width, Me.intLineHeight - 4)
            End Select
        End If
        Me.cmbSelect.Width = Me.Width - 2 - GlyphSpaceWidth - Me.intNameWidth - scW
        ' Sets the combo's x so its right edge lands 3 pixels past pnlDropDown.Width, with the
        ' rest of its width at negative x.
        Me.cmbSelect.Location = New Point(0 - Me.cmbSelect.Width + Me.pnlDropDown.Width + 3, Me.cmbSelect.Top)

        Me.pnlDropDown.Location = New Point(Me.Width - 1 - Me.pnlDropDown.Width - scW, Me.pnlDropDown.Top)
        Me.pnlDropDown.Height = Me.intLineHeight - 1
    End Sub
#End Region

#Region "項目分割バー制御"
    ''' <summary>
    ''' While the left button is held, only the picSplit preview bar moves. It is clamped between
    ''' the glyph column (or the border in flat mode) and the right edge, less the splitter and
    ''' scroll bar widths. The name width is applied on release.
    ''' </summary>
    Private Sub picSplitArea_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseMove
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            'ドラッグ中処理
            Dim posX As Integer = e.X + Me.picSplitArea.Left
            Dim intAfterSplitW As Integer
            Dim intViewW As Integer = 0
            If Me.blnCategoryClass = True Then
                intViewW += GlyphSpaceWidth
            End If
            intAfterSplitW = Me.picSplit.Width
            If Me.vscrollMain.Visible = True Then
                intAfterSplitW += Me.vscrollMain.Width
            End If
            If 1 + intViewW < posX AndAlso posX < Me.Width - 1 - intAfterSplitW Then
                Me.picSplit.Left = posX
            ElseIf posX <= 1 + intViewW Then
                Me.picSplit.Left = 1 + intViewW
            Else
                Me.picSplit.Left = Me.Width - 1 - intAfterSplitW
            End If
        End If
    End Sub

    Private Sub picSplitArea_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso Me.picSplit.Visible = True Then
            'ドラッグ終了処理
            Me.NameWidth = e.X + Me.picSplitArea.Left
            Me.picSplit.Visible = False
        End If
    End Sub

    Private Sub picSplitArea_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            'ドラッグ開始処理

            'EditBox をドッキングさせた後に移動した場合はドッキングを解除する
            DoneTextBoxEdit(True)

            ' The preview bar starts exactly over the hit area and becomes visible to mark that a
            ' drag is in progress.
            Me.picSplit.Size = Me.picSplitArea.Size
            Me.picSplit.Location = Me.picSplitArea.Location
            Me.picSplit.Visible = True
        Else
            Me.picSplit.Visible = False
        End If
    End Sub

#End Region

End Class
