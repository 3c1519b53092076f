' Shows IPropertyItem objects as rows of name and value, optionally grouped under collapsible
' category headings, and lets the user edit a value in place. Items are stored in colItem and also
' in either colOthersItem or one list per category in colCategory; refreshViewItem flattens these
' into colViewItem, and painting, hit testing and keyboard moves all index that list by row.
' SelectItemIndex lays editor overlays over the chosen row, and DoneTextBoxEdit commits or drops
' the typed text and hides every overlay, so it runs before anything that changes rows or
' scrolling. Values and selections leave the control only through its three events.
Imports System.ComponentModel
Imports net.talnotra.MyDocumentCreator.AutoComplete
Imports net.talnotra.MyDocumentCreator.ThemeControl

Namespace Forms
''' <summary>
''' Any class deriving from this control must carry the strong name with the public key given here,
''' because the runtime checks it as an inheritance demand.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.InheritanceDemand, PublicKey:="0x0024000004800000940000000602000000240000525341310004000001000100B17BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD1248BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5DBB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class PropertyList

    ''' <summary>
    ''' Raised only by DoneTextBoxEdit, after the edited item's Value has already been replaced with
    ''' the typed text.
    ''' </summary>
    Event ValueChanged(ByVal sender As Object, ByVal item As IPropertyItem)
    ''' <summary>
    ''' Raised by btnDialog_Click for StringWithDialog items. value arrives holding the current text
    ''' box text, and the handler may replace it. If cancel is left False, value is copied into the
    ''' text box, and it is not committed to the item until DoneTextBoxEdit runs.
    ''' </summary>
    Event ShowDialog(ByVal sender As Object, ByVal item As IPropertyItem, ByRef value As String, ByRef cancel As Boolean)
    ''' <summary>
    ''' selecteditem is the IPropertyItem of the row, the heading string of a category row, or
    ''' Nothing when no row is selected.
    ''' </summary>
    Event SelectIndexChanged(ByVal sender As Object, ByVal selecteditem As Object)

    ''' <summary>
    ''' Attached to txtEdit's window handle. blnAutoComp records whether suggestions are currently
    ''' applied, so that DoneTextBoxEdit switches them off only after SelectItemIndex has switched
    ''' them on.
    ''' </summary>
    Protected myAutoComp As ManuallyAutoComplete
    Protected blnAutoComp As Boolean

    ''' <summary>
    ''' Suggestion source for ColorPreviewDialog items. The typed text is still turned into a color
    ''' by item.ToColor, so this list affects suggestions only.
    ''' </summary>
    Protected colColorName As ArrayList

    ''' <summary>
    ''' Runs from the constructor after InitializeComponent, because it needs txtEdit's handle and
    ''' picSplitArea to exist. The style flags make PropertyList_Paint draw every pixel through a
    ''' double buffer.
    ''' </summary>
    Protected Overridable Sub InitializeFunction()
        myAutoComp = New ManuallyAutoComplete(txtEdit.Handle)
        myAutoComp.Options = ManuallyAutoComplete.AutoCompleteOptions.AutoSuggest
        InitializeColorName()

        InitializeSplitArea()

        SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint Or Windows.Forms.ControlStyles.DoubleBuffer Or System.Windows.Forms.ControlStyles.UserPaint, True)
    End Sub

#Region " ColorName "
    ''' <summary>
    ''' Overridable, so a subclass can supply a different suggestion list; the list is built once
    ''' per control instance.
    ''' </summary>
    Protected Overridable Sub InitializeColorName()
        colColorName = New ArrayList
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
#End Region

    ''' <summary>
    ''' Puts the splitter hit area just right of the name column, at 1 + intNameWidth +
    ''' GlyphSpaceWidth. With the defaults 80 and 14, Left becomes 95.
    ''' </summary>
    Protected Overridable Sub InitializeSplitArea()
        ' Splitterあたり
        Dim intSpaceWidth As Integer
        intSpaceWidth = 1 + intNameWidth
        intSpaceWidth += GlyphSpaceWidth

        picSplitArea.Left = intSpaceWidth

    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        InitializeFunction()

    End Sub

    ''' <summary>
    ''' Every added item, each only once, kept in insertion order. It drives duplicate checks and is
    ''' the whole view when categories are off.
    ''' </summary>
    Protected colItem As New ArrayList

    ''' <summary>
    ''' Maps a category name to an ArrayList of its items. Headings are listed in the Hashtable's
    ''' enumeration order, which need not match the order in which categories were added.
    ''' </summary>
    Protected colCategory As New Collections.Hashtable
    Protected colOthersItem As New ArrayList
    ''' <summary>
    ''' Heading text for items added without a category. The paint, mouse and key code tell this
    ''' heading apart only because its text is not a key of colCategory.
    ''' </summary>
    Protected strOthersCategoryName As String = "その他"

    ''' <summary>
    ''' An item that is already present is ignored, even if a different category is given. A Nothing
    ''' category files the item under the others heading. A new category starts expanded, but a
    ''' remembered collapse state is reused.
    ''' </summary>
    Public Overridable Sub Add(ByVal item As IPropertyItem, Optional ByVal category As String = Nothing)
        ' 登録する
        If colItem.Contains(item) Then Return
        colItem.Add(item)

        If category Is Nothing Then
            colOthersItem.Add(item)
        Else

            ' カテゴリ・分類
            If Not colCategory.ContainsKey(category) Then colCategory.Add(category, New ArrayList)
            ' カテゴリを折りたたむ
            If Not colCategoryClose.ContainsKey(category) Then colCategoryClose.Add(category, False)

            CType(colCategory.Item(category), ArrayList).Add(item)
        End If

        ' The row list is rebuilt here, but intSelectedIndex is left as it was; it still counts
        ' rows of the rebuilt list.
        refreshViewItem()

        Refresh()
    End Sub

    ''' <summary>
    ''' An item not in colItem is ignored. Otherwise it is removed from the first category list that
    ''' holds it. An emptied category stays in colCategory, and refreshViewItem drops its heading
    ''' because the list is empty.
    ''' </summary>
    Public Overridable Sub Remove(ByVal item As IPropertyItem)
        If Not colItem.Contains(item) Then Return
        colItem.Remove(item)
        ' その他
        If colOthersItem.Contains(item) Then
            colOthersItem.Remove(item)
        Else
            ' それ以外
            Dim ie As IEnumerator
            Dim de As DictionaryEntry
            ie = colCategory.GetEnumerator
            Do While ie.MoveNext
                de = CType(ie.Current, DictionaryEntry)
                Dim alist As ArrayList = CType(de.Value, ArrayList)
                If alist.Contains(item) Then
                    alist.Remove(item)
                    Exit Do
                End If
                alist = Nothing

            Loop
        End If

        refreshViewItem()

        Refresh()

    End Sub

    ''' <summary>
    ''' The pending edit is committed before the items go. Collapse states in colCategoryClose and
    ''' blnOthersClose are kept, so a category name added again keeps its old state.
    ''' </summary>
    Public Overridable Sub Clear()

        DoneTextBoxEdit(True)

        intSelectedIndex = -1
        intViewIndex = 0
        colItem.Clear()
        colCategory.Clear()
        colOthersItem.Clear()

        refreshViewItem()

        Refresh()

    End Sub

    ''' <summary>
    ''' Enumerates every item in insertion order, whatever the category mode.
    ''' </summary>
    Public Overridable Function GetEnumerator() As System.Collections.IEnumerator
        Return colItem.GetEnumerator
    End Function

    ''' <summary>
    ''' Nothing, or a name that is not a category, yields the others list. Any exception yields
    ''' Nothing.
    ''' </summary>
    Public Overridable Function GetEnumerator(ByVal category As String) As System.Collections.IEnumerator
        Try
            If category Is Nothing Then
                Return colOthersItem.GetEnumerator
            Else
                If colCategory.ContainsKey(category) Then
                    Return CType(colCategory.Item(category), IList).GetEnumerator
                Else
                    Return colOthersItem.GetEnumerator
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Protected blnCategoryClass As Boolean = True

    <Description("カテゴリ分類表示をするか？を設定・取得します。"), DefaultValue(GetType(Boolean), "True"), Category("表示")> _
    Public Overridable Property CategoryClassification() As Boolean
        Get
            Return blnCategoryClass
        End Get
        Set(ByVal Value As Boolean)

            ' The pending edit is committed before the rows change. The selected item is
            ' remembered so it can be reselected in the new layout, where its row index differs.
            DoneTextBoxEdit(True)

            Dim itemBefore As IPropertyItem = Nothing
            Dim obj As Object
            If 0 <= intSelectedIndex AndAlso intSelectedIndex < colViewItem.Count Then
                obj = colViewItem.Item(intSelectedIndex)
                If TypeOf obj Is IPropertyItem Then
                    itemBefore = CType(obj, IPropertyItem)
                End If
            End If

            intSelectedIndex = -1
            intViewIndex = 0

            blnCategoryClass = Value

            refreshViewItem()

            ' The old item may have no row in the new view, for example when it sits inside a
            ' collapsed category; the selection then stays -1. SelectIndexChanged is raised on
            ' every set, even when the value is unchanged, and carries Nothing if the old
            ' selection was a heading or is now hidden.
            If itemBefore IsNot Nothing Then
                If colViewItem.Contains(itemBefore) Then
                    intSelectedIndex = colViewItem.IndexOf(itemBefore)
                Else
                    itemBefore = Nothing
                End If
                AdjustViewIndex()
            End If

            Refresh()

            RaiseEvent SelectIndexChanged(Me, itemBefore)

        End Set
    End Property

    ''' <summary>
    ''' Used for the row frames, the column divider and the background of heading rows.
    ''' </summary>
    Protected colorGrid As Color = Color.LightGray

    <Description("グリッド線と、カテゴリ分類タイトルの背景の色を設定・取得します。"), DefaultValue(GetType(Color), "LightGray"), Category("表示")> _
    Public Overridable Property GridColor() As Color
        Get
            Return colorGrid
        End Get
        Set(ByVal Value As Color)
            colorGrid = Value
            Refresh()
        End Set
    End Property

    Protected colorCategoryTitle As Color = Color.Black
    <DefaultValue(GetType(Color), "Black"), Description("カテゴリ分類タイトルの文字色を設定・取得します。"), Category("表示")> _
    Public Overridable Property CategoryTitleColor() As Color
        Get
            Return colorCategoryTitle
        End Get
        Set(ByVal Value As Color)
            ' No Refresh is called here, so the new title color appears at the next paint.
            colorCategoryTitle = Value
        End Set
    End Property


    Protected colorBorder As Color = SystemColors.ActiveCaption
    <Category("表示"), Description("コントロールの境界線の色を設定・取得します。"), DefaultValue(GetType(Color), "ActiveCaption")> _
    Public Overridable Property BorderColor() As Color
        Get
            Return colorBorder
        End Get
        Set(ByVal Value As Color)
            colorBorder = Value
            Refresh()
        End Set
    End Property


    ''' <summary>
    ''' intNameWidth excludes the glyph column, and NameWidth reports both together. The default of
    ''' 80 + 14 is the 94 declared below.
    ''' </summary>
    Protected intNameWidth As Integer = 80
    Protected Const GlyphSpaceWidth As Integer = 14
    <DefaultValue(GetType(Integer), "94")> _
    <Category("表示"), Description("項目名表示幅を設定・取得します。カテゴリ展開用のグリフ表示範囲、ダイアログ表示ボタンやカラーサンプルを見えなくするサイズには設定出来ません。")> _
    Public Property NameWidth() As Integer
        Get
            Return intNameWidth + GlyphSpaceWidth
        End Get
        Set(ByVal Value As Integer)

            ' A request that leaves less than 10 for intNameWidth sets it to 10. Otherwise the
            ' request is capped so that the splitter, dialog button, a 24-pixel swatch and the
            ' scroll bar still fit. For example, if those widths total 60 and Width is 300, Value
            ' is capped at 239 and intNameWidth becomes 225.
            If (Value - GlyphSpaceWidth) < 10 Then
                intNameWidth = 10
            Else
                Dim intSpaceWidth As Integer
                intSpaceWidth = picSplit.Width + btnDialog.Width + 24 + vscrollMain.Width
                If Me.Width - 1 - intSpaceWidth < Value Then Value = Me.Width - 1 - intSpaceWidth

                intNameWidth = Value - GlyphSpaceWidth
                ' On a narrow control the cap above can push the width below 10 again, so the
                ' floor is applied a second time.
                If (Value - GlyphSpaceWidth) < 10 Then intNameWidth = 10
            End If

            ' Moves the splitter hit area to the new column edge.
            InitializeSplitArea()

            Refresh()

        End Set
    End Property


    ''' <summary>
    ''' Read by SelectItemIndex when a ColorPreviewDialog row is opened.
    ''' </summary>
    Private blnColorNameAutoComplete As Boolean = True
    <Category("動作"), DefaultValue(GetType(Boolean), "True"), Description("項目の値が ColorPreviewDialog の時、色名のオートコンプリート機能を使用するか？を設定・取得します。")> _
    Public Property ColorNameAutoComplete() As Boolean
        Get
            Return blnColorNameAutoComplete
        End Get
        Set(ByVal Value As Boolean)
            blnColorNameAutoComplete = Value
        End Set
    End Property

    ''' <summary>
    ''' Claiming Enter and the arrow keys as input keys makes them reach PropertyList_KeyDown
    ''' instead of being used to move focus between controls.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Enter/IME を抜く
        Select Case keyData
            Case Keys.Enter, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    ''' <summary>
    ''' Passed on to txtEdit so the overlay text matches the painted text. The row height is
    ''' measured from this font at paint time.
    ''' </summary>
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
            txtEdit.Font = Value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Passed on to txtEdit so that edited text has the same color as painted values.
    ''' </summary>
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
            txtEdit.ForeColor = Value
            Refresh()
        End Set
    End Property

    <DefaultValue(GetType(Color), "White")> _
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
            txtEdit.BackColor = Value
        End Set
    End Property

    ' 表示用文字列・配列
    Protected colViewItem As ArrayList = Nothing

    ' 描写用アイテムの抽出
    Protected Overridable Sub refreshViewItem()

        ' In category mode the others heading comes first, then each non-empty category heading
        ' with its items; a heading is stored as its name string. A collapsed group keeps its
        ' heading but loses its items. Without categories the view is a copy of colItem and has no
        ' headings. Each call replaces colViewItem with a new list.
        If blnCategoryClass Then

            Dim de As DictionaryEntry
            Dim ie, ie2 As IEnumerator


            ' カテゴリあり
            colViewItem = New ArrayList
            ' その他アイテム
            If colOthersItem.Count > 0 Then
                colViewItem.Add(strOthersCategoryName)
                ' 閉じているか？
                If Not blnOthersClose Then
                    ie2 = colOthersItem.GetEnumerator
                    Do While ie2.MoveNext
                        colViewItem.Add(ie2.Current)
                    Loop
                End If
            End If

            ie = colCategory.GetEnumerator
            Do While ie.MoveNext
                de = CType(ie.Current, DictionaryEntry)
                ' Categories whose lists have been emptied by Remove get no heading row.
                If CType(de.Value, IList).Count > 0 Then
                    colViewItem.Add(de.Key)

                    '閉じているか？
                    If Not CType(colCategoryClose.Item(de.Key), Boolean) Then
                        ie2 = CType(de.Value, IList).GetEnumerator
                        Do While ie2.MoveNext
                            colViewItem.Add(ie2.Current)
                        Loop
                    End If
                End If
            Loop


        Else
            ' カテゴリなし
            colViewItem = New ArrayList(colItem)
        End If

    End Sub

#Region " Paint関連 "
    ' 行高
    Protected intLineHeight As Integer

    ' テーマ
    Protected WithEvents myThemePaint As New ThemeControlPaint
    ' The theme has changed event 
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        ' Redraw ourself! 
        Refresh()
    End Sub


    ' 描写処理
    Protected Overridable Sub PropertyList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' 描写用グラフィック
        Dim ig As Graphics = e.Graphics
        ' 背景塗り
        ig.FillRectangle(New SolidBrush(BackColor), New Rectangle(0, 0, Width, Height))
        ' 境界 線
        ig.DrawRectangle(New Pen(colorBorder), New Rectangle(0, 0, Width - 1, Height - 1))
        ' 描写範囲
        ig.Clip = New Region(New Rectangle(1, 1, Width - 2, Height - 2))

        Dim intDrawCount As Integer
        ' The first paint can come before any Add or Clear has built the row list.
        If colViewItem Is Nothing Then
            refreshViewItem()
        End If
        Dim intRowItemCount As Integer = colViewItem.Count


        Dim blnHasDistance As Boolean = False

        ' The row height is the height of "I" plus 3, rounded to an Integer. It is set only here,
        ' so GetMouseOnIndex, AdjustViewIndex and the key handlers all use the value from the
        ' latest paint.
        intLineHeight = ig.MeasureString("I", Font).Height + 3

        ' 行数
        Dim intRowCount As Integer

        Dim intWidth As Integer

        ' Counts only rows that fit completely. For example, Height 205 with a row height of 18
        ' gives 203 \ 18 = 11 full rows and 5 spare pixels; when scrolling, a twelfth, partly
        ' visible row is then drawn.
        intRowCount = (Me.Height - 2) \ intLineHeight
        If ((Me.Height - 2) Mod intLineHeight) <> 0 Then
            blnHasDistance = True
        End If

        intWidth = Me.Width - 2

        ' Maximum = count - 1 with LargeChange = visible rows lets the scroll bar reach count -
        ' rows, which is the top index of the last page. With 30 rows and 11 visible, the top
        ' index ranges from 0 to 19.
        If intRowCount < intRowItemCount Then

            vscrollMain.Visible = True
            intWidth = intWidth - vscrollMain.Width

            vscrollMain.Minimum = 0
            vscrollMain.Maximum = intRowItemCount - 1
            vscrollMain.LargeChange = intRowCount
            ' Keeps the top row valid after rows were removed or a category was collapsed.
            If intViewIndex > vscrollMain.Maximum Then intViewIndex = vscrollMain.Maximum

            intDrawCount = intRowCount
            If blnHasDistance Then
                intDrawCount += 1
            End If

        Else
            ' When every row fits, the view is pinned to the top.
            vscrollMain.Visible = False
            intDrawCount = intRowItemCount
            intViewIndex = 0
        End If
        ' Setting Value would otherwise run vscrollMain_ValueChanged, which ends the edit and
        ' repaints from inside this paint.
        blnValueChangeEnable = False
        vscrollMain.Value = intViewIndex
        blnValueChangeEnable = True

        Dim colorPen As New Pen(colorGrid), brushFore As New SolidBrush(ForeColor), brushGrid As New SolidBrush(colorGrid), brushCategory As New SolidBrush(colorCategoryTitle)

        ' Set right after a heading row, so that consecutive headings, as from collapsed
        ' categories, get a white separator line between them.
        Dim blnEvenCategory As Boolean = False
        ' Names are cut with an ellipsis at the end, while values use EllipsisPath, which keeps
        ' the end of the text and cuts from the middle.
        Dim sf As New Drawing.StringFormat(StringFormatFlags.NoWrap)
        sf.Trimming = StringTrimming.EllipsisCharacter

        Dim sf2 As New Drawing.StringFormat(StringFormatFlags.NoWrap)
        sf2.Trimming = StringTrimming.EllipsisPath

        For i As Integer = 0 To intDrawCount - 1
            If i + intViewIndex > colViewItem.Count - 1 Then Exit For

            '一級分類枠
            If blnCategoryClass Then
                ' In category mode the frame starts at x = 15, leaving the glyph column to its
                ' left; in flat mode the row uses the full width.
                ig.DrawRectangle(colorPen, New Rectangle(15, 1 + (i * intLineHeight), intWidth - 1 - GlyphSpaceWidth, intLineHeight))
            Else
                ig.DrawRectangle(colorPen, New Rectangle(1, 1 + (i * intLineHeight), intWidth - 1, intLineHeight))
            End If

            Dim obj As Object = colViewItem.Item(i + intViewIndex)
            ' Any IPropertyItem is drawn as an item row. Any other object takes the heading branch
            ' below.
            If TypeOf obj Is IPropertyItem Then

                Dim item As IPropertyItem = CType(obj, IPropertyItem)


                ' 項目

                Dim rct As RectangleF
                If blnCategoryClass Then
                    ' In flat mode the name may also use the glyph column, because no glyphs are
                    ' drawn.
                    rct = New RectangleF(16, i * intLineHeight + 1 + 2, intNameWidth, intLineHeight - 3)
                Else
                    rct = New RectangleF(2, i * intLineHeight + 1 + 2, GlyphSpaceWidth + intNameWidth, intLineHeight - 3)
                End If
                ' The highlight covers only the name column; the value column of the selected row
                ' is covered by the editor overlay.
                If i + intViewIndex = intSelectedIndex Then
                    Dim rctBG As RectangleF
                    If blnCategoryClass Then
                        rctBG = New RectangleF(16, i * intLineHeight + 1 + 1, intNameWidth, intLineHeight - 1)
                    Else
                        rctBG = New RectangleF(2, i * intLineHeight + 1 + 1, GlyphSpaceWidth + intNameWidth, intLineHeight - 1)
                    End If
                    ig.FillRectangle(New SolidBrush(SystemColors.Highlight), rctBG)
                    ig.DrawString(item.Name, Font, New SolidBrush(SystemColors.HighlightText), rct, sf)
                Else
                    ig.DrawString(item.Name, Font, brushFore, rct, sf)
                End If

                ' The column divider sits at 2 + intNameWidth + GlyphSpaceWidth, which is 96 with
                ' the defaults.
                ig.DrawLine(colorPen, 2 + intNameWidth + GlyphSpaceWidth, 1 + (i * intLineHeight), 2 + intNameWidth + GlyphSpaceWidth, 1 + (i * intLineHeight) + intLineHeight)

                Dim rctMiniTextBox As RectangleF
                ' Color rows draw a 24-pixel swatch just right of the divider, at x = 98 with the
                ' defaults, and start the value text 24 pixels further right. SelectItemIndex
                ' places picColor and txtEdit at these same offsets.
                If item.ValueType = IPropertyItem.PropertyValueType.ColorPreviewDialog Then

                    Dim intSpaceWidth As Integer = 24
                    rctMiniTextBox = New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth + intSpaceWidth, i * intLineHeight + 1 + 2, intWidth - intNameWidth - GlyphSpaceWidth - intSpaceWidth, intLineHeight - 3)
                    ig.FillRectangle(New SolidBrush(item.ToColor(item.Value)), New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth, i * intLineHeight + 1 + 2, intSpaceWidth, intLineHeight - 3))
                    ig.DrawRectangle(New Pen(Color.Black), 2 + intNameWidth + 2 + GlyphSpaceWidth, i * intLineHeight + 1 + 2, intSpaceWidth - 1, intLineHeight - 3 - 1)
                Else
                    rctMiniTextBox = New RectangleF(2 + intNameWidth + 2 + GlyphSpaceWidth, i * intLineHeight + 1 + 2, intWidth - intNameWidth - GlyphSpaceWidth, intLineHeight - 3)
                End If
                ig.DrawString(item.Value, Font, brushFore, rctMiniTextBox, sf2)

                item = Nothing

                blnEvenCategory = False

            Else

                ' Heading rows are filled with the grid color, as GridColor's description states.
                ig.FillRectangle(brushGrid, New Rectangle(15, 1 + (i * intLineHeight), intWidth - 1 - GlyphSpaceWidth, intLineHeight))

                If blnEvenCategory Then
                    ig.DrawLine(New Pen(Color.White), 16, 1 + (i * intLineHeight), intWidth - 1, 1 + (i * intLineHeight))
                End If

                blnEvenCategory = True

                Try
                    Dim blnCategoryClose As Boolean

                    ' A heading name not found in colCategory is the others heading, whose state
                    ' is blnOthersClose. The glyph is passed True when the category is expanded.
                    If colCategory.ContainsKey(obj.ToString) Then
                        blnCategoryClose = Not CType(colCategoryClose.Item(obj.ToString), Boolean)
                    Else
                        blnCategoryClose = Not blnOthersClose
                    End If

                    ' トグルの「たたみ」「展開」状態
                    myThemePaint.DrawTreeviewGlyph(ig, New Point(4, 1 + (i * intLineHeight) + 2), blnCategoryClose)

                    ' Any exception while drawing a heading is swallowed, so the remaining rows
                    ' are still painted.
                    Dim rct As New RectangleF(16, i * intLineHeight + 1 + 2, intWidth - GlyphSpaceWidth, intLineHeight - 3)
                    ' カテゴリ名
                    ig.DrawString(obj.ToString, Font, brushCategory, rct, sf)

                    ' A selected heading gets a focus rectangle sized to its measured text, not to
                    ' the whole row.
                    If i + intViewIndex = intSelectedIndex Then
                        Dim sizeData As SizeF = ig.MeasureString(obj.ToString, Font, rct.Size, sf)
                        ControlPaint.DrawFocusRectangle(ig, New Rectangle(CInt(rct.X), CInt(rct.Y), CInt(sizeData.Width), CInt(sizeData.Height)))
                    End If

                Catch ex As Exception

                End Try

            End If

        Next

    End Sub

    ''' <summary>
    ''' This maps a y position to a view row; rows start at y = 1. For example, with a line height
    ''' of 18, y = 40 and a top index of 5, it returns 5 + 2 = 7. It returns -1 past the last row.
    ''' </summary>
    Protected Overridable Function GetMouseOnIndex(ByVal y As Integer) As Integer
        Dim intIndex As Integer
        Dim intViewRange As Integer = (y - 1) \ intLineHeight

        intIndex = intViewIndex + intViewRange

        If intIndex > (colViewItem.Count - 1) Then
            intIndex = -1
        End If
        Return intIndex
    End Function

    ''' <summary>
    ''' Sets the selection, scrolls it into view and repaints, then opens the editor for an item
    ''' row. The overlays' top is (index - intViewIndex) * intLineHeight + 3, worked out after
    ''' AdjustViewIndex so that the row is visible. itemEdit is overwritten without a commit, so
    ''' callers run DoneTextBoxEdit first.
    ''' </summary>
    Protected Overridable Sub SelectItemIndex(ByVal index As Integer)

        Dim blnIsSelectChange As Boolean = False

        If intSelectedIndex <> index Then blnIsSelectChange = True

        intSelectedIndex = index
        AdjustViewIndex()
        Refresh()

        If intSelectedIndex >= 0 Then

            ' An index past the end opens no editor and raises no event.
            If colViewItem.Count <= intSelectedIndex Then Exit Sub

            Dim obj As Object = colViewItem.Item(intSelectedIndex)

            ' 項目
            If TypeOf obj Is IPropertyItem Then

                itemEdit = CType(obj, IPropertyItem)

                With itemEdit
                    Select Case .ValueType
                        Case IPropertyItem.PropertyValueType.StringDirect
                            ' テキストボックス
                            txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 1 + 2)
                            ' Sizing depends on the item's value type, so it is done after the
                            ' text box is placed for that type.
                            ResizeEditTextBox()
                            txtEdit.Text = .Value
                            txtEdit.Visible = True
                            txtEdit.SelectAll()
                            txtEdit.Focus()

                        ' The dialog button sits at the right edge, left of the scroll bar when
                        ' the bar is shown.
                        Case IPropertyItem.PropertyValueType.StringWithDialog
                            ' ダイアログ付テキストボックス
                            Dim scw As Integer = 0
                            If vscrollMain.Visible Then scw = vscrollMain.Width
                            btnDialog.Location = New Point(Me.Width - 1 - btnDialog.Width - scw, (index - intViewIndex) * intLineHeight + 1 + 1)
                            btnDialog.Visible = True

                            txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 1 + 2)
                            ResizeEditTextBox()
                            txtEdit.Text = .Value
                            txtEdit.Visible = True
                            txtEdit.SelectAll()
                            txtEdit.Focus()

                        ' The combo box is refilled from EnumSelectList, and the same entries
                        ' become the suggestion list. Setting SelectedIndex fires
                        ' cmbSelect_SelectedValueChanged, which writes the combo text into
                        ' txtEdit; the assignment of .Value further down then overwrites it with
                        ' the stored value.
                        Case IPropertyItem.PropertyValueType.EnumSelect
                            ' プルダウン化
                            cmbSelect.Items.Clear()
                            Dim ie As IEnumerator = itemEdit.EnumSelectList.GetEnumerator
                            Dim i As Integer = 0
                            Dim ar As New ArrayList
                            Do While ie.MoveNext
                                cmbSelect.Items.Add(ie.Current)

                                ar.Add(ie.Current)

                                ' If no entry equals the current value, the cleared combo box is
                                ' left with no selection.
                                If ie.Current = itemEdit.Value Then cmbSelect.SelectedIndex = i
                                i += 1
                            Loop

                            ' オートコンプリートリスト指定
                            myAutoComp.SetListCustom(ar)
                            ' オートコンプリートに適用
                            myAutoComp.Apply(True)
                            blnAutoComp = True

                            Dim scw As Integer = 0
                            If vscrollMain.Visible Then scw = vscrollMain.Width
                            ' The drop-down panel takes the place the dialog button uses for the
                            ' other types.
                            pnlDropDown.Location = New Point(Me.Width - 1 - pnlDropDown.Width - scw, (index - intViewIndex) * intLineHeight + 1 + 1)
                            pnlDropDown.Visible = True

                            txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4, (index - intViewIndex) * intLineHeight + 1 + 2)
                            ResizeEditTextBox()
                            txtEdit.Text = .Value
                            txtEdit.Visible = True
                            txtEdit.SelectAll()
                            txtEdit.Focus()

                        Case IPropertyItem.PropertyValueType.ColorPreviewDialog
                            Dim scw As Integer = 0
                            If vscrollMain.Visible Then scw = vscrollMain.Width
                            btnDialog.Location = New Point(Me.Width - 1 - btnDialog.Width - scw, (index - intViewIndex) * intLineHeight + 1 + 1)
                            btnDialog.Visible = True

                            ' When this is off, no suggestions are attached, and blnAutoComp stays
                            ' False.
                            If blnColorNameAutoComplete Then
                                myAutoComp.SetListCustom(colColorName)
                                myAutoComp.Apply(True)
                                blnAutoComp = True

                            End If

                            ' ColorName
                            txtEdit.Location = New Point(GlyphSpaceWidth + intNameWidth + 2 + 4 + 24, (index - intViewIndex) * intLineHeight + 1 + 2)
                            ResizeEditTextBox()
                            txtEdit.Text = .Value
                            txtEdit.Visible = True
                            txtEdit.SelectAll()
                            txtEdit.Focus()

                            picColor.Location = New Point(2 + intNameWidth + 2 + GlyphSpaceWidth, (index - intViewIndex) * intLineHeight + 1 + 2)
                            picColor.Size = New Size(24, intLineHeight - 3)
                            ' The swatch overlay shows the committed value's color in the same
                            ' spot where the paint drew it.
                            picColor.BackColor = itemEdit.ToColor(itemEdit.Value)
                            picColor.Visible = True

                    End Select
                End With


            End If
            ' Raised only when the index actually changed, for heading rows as well as item rows.
            If blnIsSelectChange Then RaiseEvent SelectIndexChanged(Me, obj)
        End If
    End Sub

    ''' <summary>
    ''' The edit is committed first, because toggling a heading changes the rows. A toggled heading
    ''' keeps its index, since only the rows after it change, so it is then selected like any other
    ''' row.
    ''' </summary>
    Protected Overridable Sub PropertyList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        DoneTextBoxEdit(True)
        Dim intIndex As Integer = GetMouseOnIndex(e.Y)
        If intIndex >= 0 Then
            If Not TypeOf colViewItem.Item(intIndex) Is IPropertyItem Then
                ' Any row that is not an IPropertyItem holds a heading string.
                Dim strCategoryName As String = CType(colViewItem.Item(intIndex), String)
                If colCategory.ContainsKey(strCategoryName) Then
                    colCategoryClose.Item(strCategoryName) = Not CType(colCategoryClose.Item(strCategoryName), Boolean)
                Else
                    blnOthersClose = Not blnOthersClose
                End If

                refreshViewItem()
            End If

            SelectItemIndex(intIndex)
        End If
    End Sub

    ''' <summary>
    ''' Enter commits and Escape discards. Shift+Enter opens the dialog when the button is shown. Up
    ''' and Down step the combo box selection, whose change handler copies the entry into txtEdit. A
    ''' step that goes past the ends throws, and the exception is ignored.
    ''' </summary>
    Protected Overridable Sub txtEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEdit.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not e.Shift Then
                    DoneTextBoxEdit(True)
                Else
                    If Me.btnDialog.Visible Then
                        btnDialog_Click(btnDialog, New EventArgs)
                        e.Handled = True
                    End If
                End If

            Case Keys.Escape
                DoneTextBoxEdit(False)

            Case Keys.Up
                If pnlDropDown.Visible Then
                    Try
                        cmbSelect.SelectedIndex -= 1
                    Catch ex As Exception

                    End Try
                End If


            Case Keys.Down
                If pnlDropDown.Visible Then
                    Try
                        cmbSelect.SelectedIndex += 1
                    Catch ex As Exception

                    End Try
                End If


        End Select
    End Sub

    ''' <summary>
    ''' These keys arrive while the control itself has focus; DoneTextBoxEdit gives focus back to
    ''' it. Enter, Space, Left and Right toggle a heading or open the editor on an item row.
    ''' </summary>
    Protected Overridable Sub PropertyList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Space, Keys.Left, Keys.Right
                If intSelectedIndex >= 0 Then
                    If colViewItem.Count <= intSelectedIndex Then Exit Sub
                    If Not TypeOf colViewItem.Item(intSelectedIndex) Is IPropertyItem Then
                        Dim strCategoryName As String = CType(colViewItem.Item(intSelectedIndex), String)
                        If colCategory.ContainsKey(strCategoryName) Then
                            colCategoryClose.Item(strCategoryName) = Not CType(colCategoryClose.Item(strCategoryName), Boolean)
                        Else
                            blnOthersClose = Not blnOthersClose
                        End If

                        refreshViewItem()
                        Refresh()
                    Else
                        SelectItemIndex(intSelectedIndex)
                    End If
                End If

            Case Keys.Up, Keys.Down, Keys.PageDown, Keys.PageUp, Keys.End, Keys.Home

                Select Case e.KeyCode
                    Case Keys.Up
                        ' Up from row 0 gives -1, which AdjustViewIndex keeps as -1, and the event
                        ' then carries Nothing. Down from -1 selects row 0. Down past the last row
                        ' is clamped back by AdjustViewIndex.
                        intSelectedIndex -= 1
                    Case Keys.Down
                        intSelectedIndex += 1
                    Case Keys.PageUp
                        ' A page is the number of fully visible rows.
                        intSelectedIndex -= (Me.Height - 2) \ intLineHeight
                        If intSelectedIndex < 0 Then intSelectedIndex = 0
                    Case Keys.PageDown
                        intSelectedIndex += (Me.Height - 2) \ intLineHeight
                        If intSelectedIndex > (colViewItem.Count - 1) Then intSelectedIndex = (colViewItem.Count - 1)
                    Case Keys.Home
                        intSelectedIndex = 0
                    Case Keys.End
                        intSelectedIndex = colViewItem.Count - 1
                End Select

                AdjustViewIndex()
                Refresh()

                ' Moving with these keys never opens an editor, and the event is raised even when
                ' the index did not change.
                If 0 <= intSelectedIndex AndAlso intSelectedIndex < colViewItem.Count Then
                    RaiseEvent SelectIndexChanged(Me, colViewItem.Item(intSelectedIndex))
                Else
                    RaiseEvent SelectIndexChanged(Me, Nothing)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' With no items, nothing changes. A negative selection becomes -1. A row above the view
    ''' becomes the top row, and a row below the view becomes the last full row. For example, with
    ''' 11 rows visible, top row 5 and selection 17: 5 + 11 &lt;= 17, so the top becomes 17 - 11 + 1
    ''' = 7.
    ''' </summary>
    Protected Overridable Sub AdjustViewIndex()
        ' 選択項目を表示範囲に含める。

        If colItem.Count = 0 Then Exit Sub

        If intSelectedIndex < 0 Then
            intSelectedIndex = -1
            Exit Sub
        End If

        If intSelectedIndex < intViewIndex Then
            intViewIndex = intSelectedIndex
        Else
            ' Clamps a selection that has run past the end, for example from Down or PageDown.
            If intSelectedIndex >= colViewItem.Count Then
                intSelectedIndex = colViewItem.Count - 1
            End If

            Dim intRowCount As Integer = (Me.Height - 2) \ intLineHeight
            If intViewIndex + intRowCount <= intSelectedIndex Then
                intViewIndex = intSelectedIndex - intRowCount + 1
            End If
        End If
    End Sub


#End Region

#Region " 文字列編集 "
    ''' <summary>
    ''' The item whose editor overlay is open, or Nothing when no edit is open.
    ''' </summary>
    Protected itemEdit As IPropertyItem = Nothing


    ''' <summary>
    ''' Commits only when the text differs from the stored value. For EnumSelect items, text that is
    ''' not in EnumSelectList is dropped without notice. With no edit open, it only hides the
    ''' overlays and takes focus.
    ''' </summary>
    Protected Overridable Sub DoneTextBoxEdit(Optional ByVal Commit As Boolean = True)
        If itemEdit IsNot Nothing Then

            If Commit AndAlso (itemEdit.Value <> txtEdit.Text) Then

                Dim blnCheck As Boolean = True

                ' 項目タイプが「EnumSelect」ならば事前チェック
                If itemEdit.ValueType = IPropertyItem.PropertyValueType.EnumSelect Then
                    If itemEdit.EnumSelectList.Contains(txtEdit.Text) Then
                        blnCheck = True
                    Else
                        blnCheck = False
                    End If
                End If

                If blnCheck Then
                    ' 値を変更
                    itemEdit.Value = txtEdit.Text
                    RaiseEvent ValueChanged(Me, itemEdit)
                End If
            End If
        End If

        itemEdit = Nothing

        txtEdit.Visible = False

        ' Suggestions are switched off only if SelectItemIndex switched them on.
        If blnAutoComp Then
            myAutoComp.Apply(False)
            blnAutoComp = False
        End If

        btnDialog.Visible = False

        pnlDropDown.Visible = False

        picColor.Visible = False

        ' Taking focus back sends later keys to PropertyList_KeyDown.
        Focus()
    End Sub
#End Region

    ''' <summary>
    ''' Changes only the text box; the item's Value stays as it was until DoneTextBoxEdit commits.
    ''' </summary>
    Protected Overridable Sub btnDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDialog.Click
        If itemEdit Is Nothing Then Return
        ' ハンドラーが値を入れなければ、今の文字列のまま
        Dim strValue As String = txtEdit.Text
        With itemEdit
            Select Case .ValueType
                Case IPropertyItem.PropertyValueType.StringWithDialog
                    Dim cancel As Boolean = False
                    RaiseEvent ShowDialog(Me, itemEdit, strValue, cancel)

                    If Not cancel Then
                        txtEdit.Text = strValue
                    End If

                    txtEdit.Focus()


                Case IPropertyItem.PropertyValueType.ColorPreviewDialog

                    ' The color dialog starts from the committed value, not from any text typed
                    ' since. The color the user picks is turned back into text by FromColor.
                    myColorDialog.Color = itemEdit.ToColor(itemEdit.Value)

                    If myColorDialog.ShowDialog = DialogResult.OK Then
                        txtEdit.Text = itemEdit.FromColor(myColorDialog.Color)
                        picColor.BackColor = myColorDialog.Color
                        picColor.Visible = True
                    End If

                    txtEdit.Focus()

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Picking an entry only fills the text box; the value is checked and committed later by
    ''' DoneTextBoxEdit.
    ''' </summary>
    Protected Overridable Sub cmbSelect_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSelect.SelectedValueChanged
        txtEdit.Text = CType(sender, ComboBox).Text
        txtEdit.Focus()
    End Sub

    ''' <summary>
    ''' Scrolls one row per wheel event, whatever the size of the delta. Setting Value fires
    ''' vscrollMain_ValueChanged, which commits the edit and repaints. Any error in here is ignored.
    ''' </summary>
    Private Sub PropertyList_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel

        On Error Resume Next
        If vscrollMain.Visible Then
            If e.Delta < 0 Then
                ' Scrolls down only while the last row is still below the view.
                If (vscrollMain.Value + vscrollMain.LargeChange - 1) < vscrollMain.Maximum Then
                    vscrollMain.Value += 1
                End If
            Else
                If vscrollMain.Value > 0 Then
                    vscrollMain.Value -= 1
                End If
            End If
        End If
        On Error GoTo 0

    End Sub

    Protected Overridable Sub PropertyList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Running the setter again clamps the name column against the new width and moves the
        ' splitter area.
        NameWidth = NameWidth
        ResizeEditTextBox()

    End Sub

    ' 表示範囲の移動による再描写中にイベントを発生させない
    Protected blnValueChangeEnable As Boolean = True

    ''' <summary>
    ''' A scroll made by the user commits the edit, because the overlays would no longer sit over
    ''' their row. Paint disables this handler while it syncs the bar.
    ''' </summary>
    Protected Overridable Sub vscrollMain_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles vscrollMain.ValueChanged
        If Not blnValueChangeEnable Then Exit Sub

        DoneTextBoxEdit(True)
        intViewIndex = CType(sender, VScrollBar).Value
        Refresh()
    End Sub

    ' vscrollMain_ValueChanged で、コントロールがフォーカスを失ったときに、
    ' DoneTextBoxEditが適用されないので、汚い手だが、ちょっと処理を追加した
    Protected Overridable Sub vscrollMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscrollMain.GotFocus
        ' Handing focus back at once keeps keyboard input going to PropertyList_KeyDown.
        Focus()
    End Sub

    ''' <summary>
    ''' The text box stretches from its left edge to the right border, leaving room for the scroll
    ''' bar and, by value type, the button and the swatch. For example, a StringDirect row at Width
    ''' 300 with no scroll bar and default widths starts at 14 + 80 + 2 + 4 = 100 and is 300 - 2 -
    ''' 14 - 80 - 6 = 198 wide.
    ''' </summary>
    Protected Overridable Sub ResizeEditTextBox()
        Dim intSpaceWidth As Integer = 0
        If vscrollMain.Visible Then
            intSpaceWidth = vscrollMain.Width
        End If

        btnDialog.Location = New Point(Me.Width - 1 - btnDialog.Width - intSpaceWidth, btnDialog.Top)
        btnDialog.Height = intLineHeight - 1

        If itemEdit Is Nothing Then
            txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - intNameWidth - 6 - intSpaceWidth, intLineHeight - 4)
        Else

            With itemEdit
                Select Case .ValueType

                    Case IPropertyItem.PropertyValueType.StringDirect

                        txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - intNameWidth - 6 - intSpaceWidth, intLineHeight - 4)

                    Case IPropertyItem.PropertyValueType.StringWithDialog, IPropertyItem.PropertyValueType.EnumSelect

                        txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - intNameWidth - 5 - intSpaceWidth - btnDialog.Width, intLineHeight - 4)

                    Case IPropertyItem.PropertyValueType.ColorPreviewDialog

                        ' Color rows start 24 pixels further right, so their text box is 24
                        ' narrower and also leaves room for the button.
                        txtEdit.Size = New Size(Me.Width - 2 - GlyphSpaceWidth - intNameWidth - 6 - intSpaceWidth - 24 - btnDialog.Width, intLineHeight - 4)

                End Select
            End With
        End If

        ' The combo box is as wide as the value column. Its right edge is set to pnlDropDown.Width
        ' + 3 in its parent's coordinates, so only its right-hand end falls within that width.
        cmbSelect.Width = Me.Width - 2 - GlyphSpaceWidth - intNameWidth - intSpaceWidth
        cmbSelect.Location = New Point(0 - cmbSelect.Width + pnlDropDown.Width + 3, cmbSelect.Top)
        pnlDropDown.Location = New Point(Me.Width - 1 - pnlDropDown.Width - intSpaceWidth, pnlDropDown.Top)
        pnlDropDown.Height = intLineHeight - 1

    End Sub

    ''' <summary>
    ''' blnOthersClose is the collapse state of the others heading. colCategoryClose maps a category
    ''' name to True when that category is collapsed.
    ''' </summary>
    Protected blnOthersClose As Boolean
    Protected colCategoryClose As New Collections.Hashtable

    ''' <summary>
    ''' intViewIndex is the colViewItem index of the top row drawn. intSelectedIndex is the selected
    ''' row, or -1 when none.
    ''' </summary>
    Protected intViewIndex, intSelectedIndex As Integer

#Region " SplitArea "
    ''' <summary>
    ''' While dragging, only the picSplit marker moves; the column width changes on release. e.X is
    ''' relative to picSplitArea, so its Left is added. The marker is kept between 1, or 15 when
    ''' categories are shown, and the right border less the marker width and any scroll bar.
    ''' </summary>
    Private Sub picSplitArea_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Y軸方向の限度は設けない

            ' X軸・移動先の座標
            Dim intNewSplitAreaX As Integer = e.X + picSplitArea.Left
            ' 動作最小限度
            Dim intMinimumSpaceWidth As Integer = 0
            If blnCategoryClass Then intMinimumSpaceWidth += GlyphSpaceWidth
            ' 動作最大限度
            Dim intMaximumSpaceWidth As Integer
            intMaximumSpaceWidth = picSplit.Width
            If vscrollMain.Visible Then intMaximumSpaceWidth += vscrollMain.Width

            If 1 + intMinimumSpaceWidth < intNewSplitAreaX AndAlso intNewSplitAreaX < Me.Width - 1 - intMaximumSpaceWidth Then
                picSplit.Left = intNewSplitAreaX
            ElseIf intNewSplitAreaX <= 1 + intMinimumSpaceWidth Then
                picSplit.Left = 1 + intMinimumSpaceWidth
            Else
                picSplit.Left = Me.Width - 1 - intMaximumSpaceWidth
            End If

        End If

    End Sub

    Private Sub picSplitArea_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If picSplit.Visible Then
                ' The release position is passed through the NameWidth setter, which applies its
                ' limits and moves picSplitArea to the new edge.
                NameWidth = e.X + picSplitArea.Left
                picSplit.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starting a drag commits the edit and puts the marker over the hit area; any other button
    ''' hides the marker.
    ''' </summary>
    Private Sub picSplitArea_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplitArea.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DoneTextBoxEdit(True)
            picSplit.Size = picSplitArea.Size
            picSplit.Location = picSplitArea.Location
            picSplit.Visible = True
        Else
            picSplit.Visible = False
        End If

    End Sub


#End Region
End Class
End Namespace
