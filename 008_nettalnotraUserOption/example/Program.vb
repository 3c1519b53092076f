''' <summary>
''' UserOption の例: 各種オプションを VB の設定と、現在のユーザーのレジストリに保存・再読込・リセットする
''' </summary>
Module Program

    Sub Main()
        ' Run uses only the IApplicationSection interface, so the same steps work on both kinds of
        ' storage.
        Run("VB の設定", New VBApplicationSection("nettalnotraUserOptionExample"))
        Run("現在のユーザーのレジストリ", New CurrentUserApplicationSection("talnotra", "nettalnotraUserOptionExample"))
    End Sub

    Private Sub Run(ByVal strTitle As String, ByVal sec As IApplicationSection)
        Console.WriteLine("== " & strTitle)

        ' 保存
        Dim optBool As New BooleanOption(sec, "Bool", False)
        Dim optDate As New DateOption(sec, "Date", New Date(2000, 1, 1))
        Dim optInt As New IntegerOption(sec, "Int", 0, 100, 10)
        Dim optStr As New StringOption(sec, "Str", "既定値")
        ' The console output below prints the raw stored text beside the value read back, which
        ' shows that the stored form differs from the plain string.
        Dim optEnc As New EncipheredStringOption(sec, "Enc", "example1", "vector12", "")
        Dim optBounds As New WindowBoundsOption(sec, "Window", New Rectangle(0, 0, 320, 240))
        optBool.Value = True
        ' Now includes the time of day, so the printed date changes on every run.
        optDate.Value = Now
        optInt.Value = 42
        optStr.Value = "保存した文字列"
        optEnc.Value = "暗号化して保存する文字列"
        optBounds.Value = New Rectangle(100, 80, 640, 480)
        ' All six options are saved through the shared IUserOption interface.
        For Each opt As IUserOption In New IUserOption() {optBool, optDate, optInt, optStr, optEnc, optBounds}
            opt.SaveSetting()
        Next

        ' 再読込
        optBool.LoadSetting() : optDate.LoadSetting() : optInt.LoadSetting()
        optStr.LoadSetting() : optEnc.LoadSetting() : optBounds.LoadSetting()
        Console.WriteLine("再読込: Bool=" & optBool.Value & " Date=" & optDate.Value & " Int=" & optInt.Value)
        Console.WriteLine("        Str=" & optStr.Value & " Enc=" & optEnc.Value & " (保存値 " & sec.ReadKeyValue("Enc", "") & ")")
        Console.WriteLine("        Window=" & optBounds.Value.ToString())

        ' リセット
        optInt.ResetSetting() : optInt.SaveSetting()
        optStr.ResetSetting() : optStr.SaveSetting()
        optInt.LoadSetting() : optStr.LoadSetting()
        Console.WriteLine("リセット後: Int=" & optInt.Value & " Str=" & optStr.Value)
    End Sub

End Module
