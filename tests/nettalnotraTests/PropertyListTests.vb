Imports net.talnotra.Forms

Public Class PropertyListTests

    ''' <summary>
    ''' 行の選択と確定を、クリックと Enter と同じ処理で呼ぶためのサブクラス。
    ''' </summary>
    Private Class TestPropertyList
        Inherits PropertyList

        Public Sub SelectRow(ByVal name As String)
            ' SelectItemIndex is called for every row with that name, so the last match ends up
            ' selected.
            For i As Integer = 0 To colViewItem.Count - 1
                If TypeOf colViewItem(i) Is IPropertyItem AndAlso CType(colViewItem(i), IPropertyItem).Name = name Then SelectItemIndex(i)
            Next
        End Sub

        Public Sub Type(ByVal text As String)
            Controls("txtEdit").Text = text
            ' Commits the typed text the way pressing Enter would.
            DoneTextBoxEdit(True)
        End Sub

        Public Sub ClickDialogButton()
            btnDialog_Click(Me, EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub EditsItemsByCategoryAndRaisesItsEvents()
        Dim itemText As New PropertyItem("Text", "a")
        Dim itemFile As New PropertyItem("File", "C:\old.png", "", IPropertyItem.PropertyValueType.StringWithDialog)
        Dim itemBool As New PropertyItem("Bool", "False", "", IPropertyItem.PropertyValueType.EnumSelect, New ArrayList(New String() {"False", "True"}))
        Dim itemColor As New PropertyItem("Color", "#ff8000", "", IPropertyItem.PropertyValueType.ColorPreviewDialog)
        ' The colour value is uppercased on construction, so "#ff8000" reads back as "#FF8000".
        Assert.Equal("#FF8000", itemColor.Value)

        Using frm As New Form(), lst As New TestPropertyList()
            lst.Dock = DockStyle.Fill
            frm.Controls.Add(lst)
            lst.Add(itemText, "定義")
            lst.Add(itemFile, "定義")
            lst.Add(itemBool, "表示")
            ' Added without a category argument.
            lst.Add(itemColor)
            frm.Show()
            ' Shown and pumped once so the rows are laid out before any row is selected.
            Application.DoEvents()

            Dim colChanged As New List(Of String)
            Dim selected As Object = Nothing
            ' Each raised ValueChanged is recorded as Name=Value, so the final list shows which
            ' commits counted and in what order.
            AddHandler lst.ValueChanged, Sub(sender, item) colChanged.Add(item.Name & "=" & item.Value)
            AddHandler lst.SelectIndexChanged, Sub(sender, item) selected = item
            ' ハンドラーのないダイアログボタンは値を消さない
            lst.SelectRow("File")
            lst.ClickDialogButton()
            ' The value must stay as it was. The recorded list starts with "Text=b", so this
            ' retype raises no ValueChanged either.
            lst.Type(lst.Controls("txtEdit").Text)
            Assert.Equal("C:\old.png", itemFile.Value)
            ' The handler sets the ByRef value. Typing the edit box's text back afterwards is
            ' expected to commit "C:\icon.png".
            AddHandler lst.ShowDialog, Sub(sender As Object, item As IPropertyItem, ByRef value As String, ByRef cancel As Boolean) value = "C:\icon.png"

            lst.SelectRow("Text")
            Assert.Same(itemText, selected)
            lst.Type("b")
            lst.SelectRow("File")
            lst.ClickDialogButton()
            lst.Type(lst.Controls("txtEdit").Text)
            ' 一覧にない値は捨てられる
            lst.SelectRow("Bool")
            lst.Type("Maybe")
            lst.SelectRow("Bool")
            lst.Type("True")
            lst.SelectRow("Color")
            ' A colour name such as Blue is expected to be kept as typed.
            lst.Type("Blue")

            Assert.Equal(New String() {"Text=b", "File=C:\icon.png", "Bool=True", "Color=Blue"}, colChanged.ToArray())
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub EndKeepsTheLastRowInViewWhenTheRowsFitExactly(ByVal blnMyDocumentCreator As Boolean)
        Using frm As New Form()
            Dim lst As Object
            ' Both PropertyList kinds run through the same late-bound calls on Object.
            If blnMyDocumentCreator Then lst = New net.talnotra.MyDocumentCreator.Forms.PropertyList() Else lst = New PropertyList()
            frm.Controls.Add(lst)
            For i As Integer = 1 To 10
                If blnMyDocumentCreator Then lst.Add(New net.talnotra.MyDocumentCreator.Forms.PropertyItem("Item" & i, "v")) Else lst.Add(New PropertyItem("Item" & i, "v"))
            Next
            frm.Show()
            lst.Refresh()
            Dim typ As Type = lst.GetType()
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim intLineHeight As Integer = CInt(typ.GetField("intLineHeight", flags).GetValue(lst))
            ' The height is exactly five rows plus 2 px, so five rows fit with no partial row.
            lst.Height = 2 + 5 * intLineHeight
            ' OnKeyDown is protected and is invoked by reflection. After End, the selected index
            ' minus the first visible index must be 4, which puts the last item on the bottom
            ' visible row.
            GetType(Control).GetMethod("OnKeyDown", flags).Invoke(lst, New Object() {New KeyEventArgs(Keys.End)})
            Dim intRow As Integer = CInt(typ.GetField("intSelectedIndex", flags).GetValue(lst)) - CInt(typ.GetField("intViewIndex", flags).GetValue(lst))
            Assert.Equal(4, intRow)
        End Using
    End Sub

End Class
