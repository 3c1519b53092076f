''' <summary>
''' AutoComplete の例: テキストボックスに独自リストの ManuallyAutoComplete と、ShellAutoComplete を付ける
''' </summary>
Module Program

    Sub Main()
        Application.EnableVisualStyles()

        Dim frm As New Form
        frm.Text = "AutoComplete の例"
        frm.ClientSize = New Size(360, 110)

        Dim txtColor As New TextBox
        txtColor.SetBounds(12, 12, 336, 20)
        Dim txtFile As New TextBox
        txtFile.SetBounds(12, 44, 336, 20)
        Dim lblInfo As New Label
        lblInfo.SetBounds(12, 76, 336, 30)
        frm.Controls.AddRange(New Control() {txtColor, txtFile, lblInfo})

        ' 独自リスト（色の名前）の候補
        Dim autoColor As New ManuallyAutoComplete(txtColor)
        autoColor.Options = ManuallyAutoComplete.AutoCompleteOptions.SuggestAppend
        ' The candidates are plain strings given through an ArrayList; Options and the list are
        ' both set before Apply(True) is called.
        autoColor.SetListCustom(New ArrayList(New String() {"Red", "RosyBrown", "RoyalBlue", "Blue", "BlueViolet"}))
        autoColor.Apply(True)

        ' シェルのファイルシステムの候補（Windows のシェルがなければ、そう表示して続ける）
        lblInfo.Text = "上: 色の名前、下: ファイル名を補完します"
        ' Start calls into the Windows shell; if its DLL cannot be loaded it throws
        ' DllNotFoundException, which is caught so the form still opens, the colour box still
        ' completes, and the label explains the situation.
        Try
            ShellAutoComplete.Start(txtFile, ShellAutoComplete.SHACF_FILESYSTEM)
        Catch ex As DllNotFoundException
            lblInfo.Text = "Windows のシェルがないので、オートコンプリートは使えません"
        End Try
        ' The label text is echoed to the console so the outcome shows even without looking at the
        ' form.
        Console.WriteLine(lblInfo.Text)

        Application.Run(frm)
    End Sub

End Module
