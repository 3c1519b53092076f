' スタブ（stand-in）: 製品のライセンスキー検査はソースに含まれていないので、その代わりにこのクラスを
' プログラムに組み込む。どのキーも認めない（常に False）。キーを作る機能も持たない。
Namespace License

    ''' <summary>
    ''' ライセンスキーの検査（stand-in: 常に拒否する）
    ''' </summary>
    Public NotInheritable Class LicenseKey

        Private Sub New()
        End Sub

        ''' <summary>
        ''' ID・名前・キーの組がライセンスとして正しいか？ stand-in なので、どの組も認めない。
        ''' </summary>
        Public Shared Function IsValid(ByVal id As String, ByVal name As String, ByVal key As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
