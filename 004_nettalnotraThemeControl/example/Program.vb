''' <summary>
''' ThemeControl の例: テーマ対応コントロールを並べたフォーム（uxtheme がなければクラシック表示）
''' </summary>
Module Program

    Sub Main()
        Application.EnableVisualStyles()

        Dim frm As New Form
        frm.Text = "ThemeControl の例"
        frm.ClientSize = New Size(400, 330)

        Dim tlb As New ThemeToolBar
        ' Buttons.Add with a string creates a button with that text; TextAlign Right puts the text
        ' beside the button image instead of below it.
        tlb.Buttons.Add("新規")
        tlb.Buttons.Add("開く")
        tlb.TextAlign = ToolBarTextAlign.Right

        Dim grp As New ThemeGroupBox
        grp.Text = "グループ"
        ' The child bounds below are relative to the group box, because the controls are added to
        ' grp rather than to the form.
        grp.SetBounds(12, 40, 376, 280)

        Dim lbl As New ThemeLabel
        lbl.Text = "ラベル"
        lbl.SetBounds(12, 24, 100, 20)
        Dim lnk As New ThemeLinkLabel
        lnk.Text = "リンクラベル"
        lnk.SetBounds(120, 24, 120, 20)
        Dim txt As New ThemeTextBox
        txt.Text = "テキストボックス"
        txt.SetBounds(12, 52, 200, 20)
        Dim cmb As New ThemeComboBox
        cmb.Items.AddRange(New Object() {"コンボボックス", "項目 2"})
        cmb.SelectedIndex = 0
        cmb.SetBounds(220, 52, 140, 20)
        Dim chk As New ThemeCheckBox
        chk.Text = "チェックボックス"
        chk.SetBounds(12, 84, 160, 24)
        Dim rdo As New ThemeRadioButton
        rdo.Text = "ラジオボタン"
        rdo.SetBounds(180, 84, 160, 24)
        Dim lst As New ThemeListBox
        lst.Items.AddRange(New Object() {"リストボックス", "項目 2", "項目 3"})
        lst.SetBounds(12, 116, 200, 80)
        Dim trk As New ThemeTrackBar
        trk.SetBounds(12, 204, 200, 40)
        Dim btn As New ThemeButton
        btn.Text = "ボタン"
        btn.SetBounds(260, 240, 100, 28)
        ' The lambda leaves out the Click arguments, which VB's relaxed delegate conversion
        ' allows.
        AddHandler btn.Click, Sub() frm.Close()

        grp.Controls.AddRange(New Control() {lbl, lnk, txt, cmb, chk, rdo, lst, trk, btn})
        frm.Controls.Add(grp)
        ' A ToolBar docks to the top by default, so it sits above the group box, which starts at y
        ' = 40.
        frm.Controls.Add(tlb)
        ' A new ThemeControlPaint is created only to read ThemeSupported for this console message.
        Console.WriteLine("テーマ: " & If(New ThemeControlPaint().ThemeSupported, "有効", "無効（クラシック表示）"))
        Application.Run(frm)
    End Sub

End Module
