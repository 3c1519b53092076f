Imports System.IO
Imports net.talnotra.IconPlus

Public Class IconPlusTests

    <Fact>
    Public Sub WritesAnIconOfSeveralSizesAndReadsItBack()
        ' A unique file name in the temp folder, so parallel runs don't collide.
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
        ' Sizes follow the order of Add, so index 2 is the 48 px image and index 1 is the 32 px
        ' one.
        Assert.Equal(New Size(48, 48), CType(reader.Sizes(2), Size))
        Assert.Equal(32, reader(1).Width)
        File.Delete(strFile)
    End Sub

#Region " 003 の写しと 005 の両方で確かめる "

    ''' <summary>
    ''' Both writer kinds are returned as Object, so Add and Save are late-bound, which VB allows
    ''' only with Option Strict Off.
    ''' </summary>
    Private Shared Function NewWriter(ByVal strPart As String) As Object
        If strPart = "003" Then Return New net.talnotra.MyDocumentCreator.IconPlus.MultiIconWriter()
        Return New MultiIconWriter()
    End Function

    ''' <summary>
    ''' "003" selects the MyDocumentCreator copy; any other string selects the IconPlus one.
    ''' </summary>
    Private Shared Function NewReader(ByVal strPart As String, ByVal strFile As String) As Object
        If strPart = "003" Then Return New net.talnotra.MyDocumentCreator.IconPlus.MultiIconReader(strFile)
        Return New MultiIconReader(strFile)
    End Function

    ''' <summary>
    ''' 左半分 left、右半分 right の画像を type（ICONTYPE の値）で 1 枚だけ持つアイコンを書く。
    ''' </summary>
    Private Shared Function SaveIcon(ByVal strPart As String, ByVal intWidth As Integer, ByVal type As Integer, ByVal left As Color, ByVal right As Color) As String
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ico")
        Dim writer As Object = NewWriter(strPart)
        Using bmp As New Bitmap(intWidth, intWidth)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(left)
                ' SourceCopy makes the right half replace the cleared colour instead of blending
                ' with it, so a Transparent right colour really clears pixels.
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                Using br As New SolidBrush(right)
                    ' The right half starts at intWidth \ 2. For width 20 it covers x 10 to 19,
                    ' and for width 16 it covers x 8 to 15.
                    g.FillRectangle(br, intWidth \ 2, 0, intWidth - intWidth \ 2, intWidth)
                End Using
            End Using
            writer.Add(bmp, type)
        End Using
        writer.Save(strFile)
        Return strFile
    End Function

    Private Shared Function FirstImage(ByVal strPart As String, ByVal strFile As String) As Bitmap
        ' The reader's default item is an Icon. Its first entry is converted to a Bitmap for pixel
        ' checks.
        Return CType(NewReader(strPart, strFile)(0), Icon).ToBitmap()
    End Function

    <Theory>
    <InlineData("003")>
    <InlineData("005")>
    Public Sub EachReaderKeepsItsOwnFile(ByVal strPart As String)
        ' Two readers are open at once on different files. Each must return its own colour at (8,
        ' 8), a point inside both the 16 px and the 48 px image.
        Dim strRed As String = SaveIcon(strPart, 16, 4, Color.Red, Color.Red)
        Dim strBlue As String = SaveIcon(strPart, 48, 4, Color.Blue, Color.Blue)
        Dim readerRed As Object = NewReader(strPart, strRed)
        Dim readerBlue As Object = NewReader(strPart, strBlue)
        Assert.Equal(Color.Red.ToArgb(), CType(readerRed(0), Icon).ToBitmap().GetPixel(8, 8).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), CType(readerBlue(0), Icon).ToBitmap().GetPixel(8, 8).ToArgb())
        File.Delete(strRed)
        File.Delete(strBlue)
    End Sub

    <Fact>
    Public Sub Reads256PixelEntriesAs256()
        ' A 256 px entry is recorded with size 0 in the ICO directory, and the reader must report
        ' it as 256.
        Dim strFile As String = SaveIcon("005", 256, 4, Color.Red, Color.Red)
        Assert.Equal(New Size(256, 256), CType(New MultiIconReader(strFile).Sizes(0), Size))
        File.Delete(strFile)
    End Sub

    <Theory>
    <InlineData("003", 0)>
    <InlineData("003", 1)>
    <InlineData("005", 0)>
    <InlineData("005", 1)>
    Public Sub TwoAndSixteenColourIconsKeepTheirColours(ByVal strPart As String, ByVal type As Integer)
        Dim strFile As String = SaveIcon(strPart, 16, type, Color.Black, Color.White)
        Dim bmp As Bitmap = FirstImage(strPart, strFile)
        ' Pixel (2, 8) lies in the black left half and (13, 8) in the white right half of the 16
        ' px image.
        Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(2, 8).ToArgb())
        Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(13, 8).ToArgb())
        File.Delete(strFile)
    End Sub

    <Theory>
    <InlineData("003")>
    <InlineData("005")>
    Public Sub ManyColoursAreSavedAsTheNearest256(ByVal strPart As String)
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ico")
        Dim writer As Object = NewWriter(strPart)
        Using bmp As New Bitmap(32, 32)
            For x As Integer = 0 To 31
                For y As Integer = 0 To 31
                    ' Red is x*8, green is y*8 and blue stays 128. That gives 32 × 32 = 1024
                    ' distinct colours, more than 256.
                    bmp.SetPixel(x, y, Color.FromArgb(x * 8, y * 8, 128))
                Next
            Next
            writer.Add(bmp, 2)
        End Using
        writer.Save(strFile)
        ' 最初の 256 色は x = 0 ～ 7 の列。それより右の色は、そのうち最も近い色になる
        Dim bmpRead As Bitmap = FirstImage(strPart, strFile)
        ' Pixel (7, 31) is among the first 256 colours and keeps (56, 248, 128). Pixel (31, 31),
        ' which is (248, 248, 128), must map to that same kept colour.
        Assert.Equal(Color.FromArgb(56, 248, 128).ToArgb(), bmpRead.GetPixel(7, 31).ToArgb())
        Assert.Equal(Color.FromArgb(56, 248, 128).ToArgb(), bmpRead.GetPixel(31, 31).ToArgb())
        File.Delete(strFile)
    End Sub

    <Theory>
    <InlineData("003")>
    <InlineData("005")>
    Public Sub WidthsThatAreNotAMultipleOfEightAreSaved(ByVal strPart As String)
        Dim strFile As String = SaveIcon(strPart, 20, 4, Color.Red, Color.Transparent)
        Dim bmp As Bitmap = FirstImage(strPart, strFile)
        ' Width 20 is not a multiple of 8. Pixel (3, 19) is in the red left half, and (19, 19)
        ' must be fully transparent.
        Assert.Equal(20, bmp.Width)
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(3, 19).ToArgb())
        Assert.Equal(0, bmp.GetPixel(19, 19).A)
        File.Delete(strFile)
    End Sub

#End Region

    <Fact>
    Public Sub PngEntryIsKeptWithoutFineThumbnail()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".ico")
        Dim writer As New net.talnotra.MyDocumentCreator.IconPlus.MultiIconWriter()
        ' The 16 px image plus the 256 px VistaPngResource must give exactly 2 entries, with the
        ' 256 px one at index 1.
        writer.FineThumbnail = False
        writer.VistaPngResource = New Bitmap(256, 256)
        Using bmp As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
            End Using
            writer.Add(bmp)
        End Using
        writer.Save(strFile)
        Dim reader As New net.talnotra.MyDocumentCreator.IconPlus.MultiIconReader(strFile)
        Assert.Equal(2, reader.Count)
        Assert.Equal(New Size(256, 256), CType(reader.Sizes(1), Size))
        Assert.Equal(Color.Red.ToArgb(), reader(0).ToBitmap().GetPixel(8, 8).ToArgb())
        File.Delete(strFile)
    End Sub

End Class
