Imports System.IO
Imports net.talnotra.IconPlus

Public Class IconPlusTests

    <Fact>
    Public Sub WritesAnIconOfSeveralSizesAndReadsItBack()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ico")
        Dim writer As New MultiIconWriter()
        For Each intSize As Integer In New Integer() {16, 32, 48}
            Dim bmp As New Bitmap(intSize, intSize)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.FromArgb(200, 255, 0, 0))
            End Using
            writer.Add(bmp, MultiIconWriter.ICONTYPE.Col_ALPHA)
        Next
        writer.Save(strFile)

        Dim reader As New MultiIconReader(strFile)
        Assert.Equal(3, reader.Count)
        Assert.Equal(New Size(48, 48), CType(reader.Sizes(2), Size))
        Assert.Equal(32, reader(1).Width)
        File.Delete(strFile)
    End Sub

End Class
