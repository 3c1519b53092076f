Imports System.IO

''' <summary>
''' MultiIconWriter / MultiIconReader の例: 描いたビットマップから複数サイズの .ico を書き、読み戻す
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        ' The first command-line argument, if given, is the output path; otherwise example.ico in
        ' the temp folder is used.
        Dim strFile As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "example.ico"))

        ' 16, 32, 48 ピクセルの円を描いて、アルファ付きと 256 色で追加する
        Dim writer As New MultiIconWriter()
        For Each intSize As Integer In New Integer() {16, 32, 48}
            Dim bmp As New Bitmap(intSize, intSize)
            Using g As Graphics = Graphics.FromImage(bmp)
                ' Width and height are size - 1 so the right and bottom edges stay inside the
                ' bitmap: for 16 the circle spans pixels 0 to 15.
                g.FillEllipse(Brushes.SteelBlue, 0, 0, intSize - 1, intSize - 1)
            End Using
            ' Each bitmap is added twice, with alpha and as 256 colours, so six images are added
            ' across the three sizes.
            writer.Add(bmp, MultiIconWriter.ICONTYPE.Col_ALPHA)
            writer.Add(bmp, MultiIconWriter.ICONTYPE.Col_256)
        Next
        writer.Save(strFile)
        Console.WriteLine("書き込みました: " & strFile)

        Dim reader As New MultiIconReader(strFile)
        Console.WriteLine("アイコンの数: " & reader.Count)
        For i As Integer = 0 To reader.Count - 1
            ' Sizes(i) is converted to Size with CType before its width and height are read.
            Dim sz As Size = CType(reader.Sizes(i), Size)
            Console.WriteLine("  " & i & ": " & sz.Width & " x " & sz.Height)
        Next
    End Sub

End Module
