''' <summary>
''' PropertyList の例: 2 つのカテゴリに、値の種類ごとに 1 つずつ項目を並べ、ValueChanged を表示する
''' </summary>
Module Program

    ''' <summary>
    ''' Add takes the item and then its category name; the first two items share "定義" and the last
    ''' two share "表示", which gives the two categories.
    ''' </summary>
    Sub Main()
        Application.EnableVisualStyles()

        Dim frm As New Form
        frm.Text = "PropertyList の例"
        frm.ClientSize = New Size(420, 300)

        Dim lblInfo As New Label
        lblInfo.Dock = DockStyle.Bottom
        lblInfo.Text = "値を編集してください"

        Dim lstProperty As New PropertyList
        lstProperty.Dock = DockStyle.Fill
        lstProperty.Add(New PropertyItem("Name", "アイコン", "文字列を直接入力します"), "定義")
        lstProperty.Add(New PropertyItem("FileName", "", "ダイアログでファイルを指定します", IPropertyItem.PropertyValueType.StringWithDialog), "定義")
        ' An EnumSelect item gets its choices from the list passed last, and its starting value
        ' "True" is one of those choices.
        lstProperty.Add(New PropertyItem("Enabled", "True", "一覧から選びます", IPropertyItem.PropertyValueType.EnumSelect, New ArrayList(New String() {"False", "True"})), "表示")
        lstProperty.Add(New PropertyItem("Color", "SteelBlue", "色を指定します", IPropertyItem.PropertyValueType.ColorPreviewDialog), "表示")

        ' The handler receives the edited item itself, so it reads the new Name and Value from
        ' that item rather than searching the list.
        AddHandler lstProperty.ValueChanged, _
            Sub(sender As Object, item As IPropertyItem)
                lblInfo.Text = "ValueChanged: " & item.Name & " = " & item.Value
                Console.WriteLine(lblInfo.Text)
            End Sub
        ' value and cancel are passed ByRef: on OK the chosen file name is written into value,
        ' otherwise cancel is set.
        AddHandler lstProperty.ShowDialog, _
            Sub(sender As Object, item As IPropertyItem, ByRef value As String, ByRef cancel As Boolean)
                Using dlg As New OpenFileDialog
                    If dlg.ShowDialog() = DialogResult.OK Then value = dlg.FileName Else cancel = True
                End Using
            End Sub

        ' The Fill list is added before the Bottom label; WinForms docks controls in reverse order
        ' of the collection, so the label takes the bottom strip first and the list fills what
        ' remains.
        frm.Controls.Add(lstProperty)
        frm.Controls.Add(lblInfo)
        Application.Run(frm)
    End Sub

End Module
