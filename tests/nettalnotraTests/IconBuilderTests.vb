Imports System.IO
Imports System.Threading
Imports net.talnotra.MyDocumentCreator

Public Class IconBuilderTests
    Implements IDisposable

    ''' <summary>
    ''' Holds a unique temp folder per test instance, with a trailing separator so file names can be
    ''' appended directly. Dispose deletes it recursively, build0 included.
    ''' </summary>
    Private strFolder As String

    Public Sub New()
        strFolder = Path.Combine(Path.GetTempPath(), "mdc" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(strFolder, True)
    End Sub

    ''' <summary>
    ''' レベル 1 に colors.Length 色（Red は前に付く）、levels 段のレベル、画像 1 枚のレイヤのプロジェクト。
    ''' </summary>
    Private Function MakeProject(ByVal levels As Integer, ByVal colors() As String) As Project
        ' Writes the solid green 256×256 PNG that the project's single layer resource points at.
        Using bmp As New Bitmap(256, 256)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Green)
            End Using
            bmp.Save(strFolder & "green.png", Imaging.ImageFormat.Png)
        End Using
        Dim prj As New Project
        prj.Name = "Folder"
        prj.RootFolder = strFolder
        ' Creates levels × colors.Length colour variations. For example, MakeProject(4, four
        ' colours) gives 4 × 4 × 4 × 4 = 256 combinations, which the cancel test uses as its
        ' bound.
        For lv As Integer = 1 To levels
            Dim vl As VariationLevel = prj.AddVariationLevel()
            For Each strColor As String In colors
                Dim cv As ColorVariation = vl.AddColorVariation()
                ' Names carry the level number, so Red at level 1 becomes Red1. AdditionFront is
                ' "True" only for Red, which gives "Red1 Folder" but "Folder Blue1".
                cv.AdditionalName = strColor & lv
                cv.AdditionFront = CStr(strColor = "Red")
            Next
        Next
        Dim lr As LayerResource = prj.AddLayer().AddLayerResource()
        lr.ResizableImage.FileName = "green.png"
        Return prj
    End Function

    ''' <summary>
    ''' ビルドを始め、Done が来るまで待つ。
    ''' </summary>
    Private Shared Sub BuildAndWait(ByVal builder As IconBuilder, ByVal prj As Project)
        ' The test thread blocks on this event until Done sets it. WaitOne returns False after 60
        ' s, which fails the assertion.
        Dim done As New ManualResetEvent(False)
        Dim handler As IconBuilder.DoneEventHandler = Sub() done.Set()
        AddHandler builder.Done, handler
        builder.Build(prj)
        Assert.True(done.WaitOne(60000))
        ' The handler is removed so that repeated calls with the same builder don't stack
        ' handlers.
        RemoveHandler builder.Done, handler
    End Sub

    <Fact>
    Public Sub PngOutputsBehindTheLicenceLandInTheBuildFolder()
        Dim prj As Project = MakeProject(1, New String() {"Red", "Blue"})
        prj.PngIcon = True
        prj.PngIntroduction = True
        prj.PngPixel64 = True
        prj.PngPixel128 = True
        prj.VistaPng = True

        Dim builder As New IconBuilder()
        BuildAndWait(builder, prj)
        Assert.False(builder.Result.BuildError)

        ' 区切り文字を名前に含むファイルがプロジェクトのフォルダーにできていない
        Assert.Equal(New String() {strFolder & "green.png"}, Directory.GetFiles(strFolder))
        Dim files As New List(Of String)(Directory.GetFiles(strFolder & "build0").Select(Function(f) Path.GetFileName(f)))
        For Each strName As String In New String() {"Red1 Folder", "Folder Blue1"}
            Assert.Contains(strName & ".ico", files)
            ' Suffixes that already contain Pixel are used as they are, and the others get Pixel
            ' appended. For example, "Red1 Folder 16Pixel.png" and "Red1 Folder 16Pixel
            ' 256Color.png".
            For Each strSuffix As String In New String() {"16", "24", "32", "48", "256", "64", "128", "16Pixel 256Color", "48Pixel 256Color"}
                Assert.Contains(strName & " " & strSuffix & If(strSuffix.Contains("Pixel"), "", "Pixel") & ".png", files)
            Next
        Next
        Assert.Contains("Introduction Pixel16.png", files)
        Assert.Contains("Introduction PixelVista.png", files)
        ' The test expects 12 files per icon plus 5 shared files, 29 in all. Only some of them are
        ' named above.
        Assert.Equal(2 * 12 + 5, files.Count)
    End Sub

    <Fact>
    Public Sub CancelStopsTheBuildWithoutDone()
        Dim prj As Project = MakeProject(4, New String() {"Red", "Blue", "Green", "Gray"})
        Dim builder As New IconBuilder()
        Dim done As New ManualResetEvent(False)
        AddHandler builder.Done, Sub() done.Set()
        builder.Build(prj)
        ' The 300 ms pause lets the build get under way before Cancel.
        Thread.Sleep(300)
        builder.Cancel()
        Assert.False(done.WaitOne(3000))
        Dim intCount As Integer = Directory.GetFiles(strFolder & "build0").Length
        ' The file count is taken, then taken again a second later. Equal counts show that no
        ' files were written after Cancel. Fewer than 256 shows the build stopped before it made
        ' every combination.
        Thread.Sleep(1000)
        Assert.Equal(intCount, Directory.GetFiles(strFolder & "build0").Length)
        Assert.True(intCount < 256)

        ' 同じビルダーでもう一度ビルドしても、取り消しが効く
        prj.IsRebuild = True
        builder.Build(prj)
        Thread.Sleep(300)
        builder.Cancel()
        ' The done event is still unset from the first run, so this confirms that neither build
        ' raised Done.
        Assert.False(done.WaitOne(3000))
        intCount = Directory.GetFiles(strFolder & "build0").Length
        Thread.Sleep(1000)
        Assert.Equal(intCount, Directory.GetFiles(strFolder & "build0").Length)
    End Sub

    <Fact>
    Public Sub ASecondBuildIntroducesOnlyItsOwnIcons()
        Dim prj As Project = MakeProject(1, New String() {"Red", "Blue"})
        prj.PngIntroduction = True
        Dim builder As New IconBuilder()
        For intBuild As Integer = 1 To 2
            ' Both builds use the same builder and the same build0. The second introduction image
            ' must not carry icons over from the first.
            prj.IsRebuild = True
            BuildAndWait(builder, prj)
        Next
        ' 2 個のアイコンは左の 2 枠だけに並ぶ
        Using bmp As New Bitmap(strFolder & "build0" & Path.DirectorySeparatorChar & "Introduction Pixel16.png")
            ' Slots are 16 px wide. Pixel (24, 8) is the centre of the second slot and must be
            ' opaque. Pixel (40, 8) is the centre of the third slot and must be empty.
            Assert.Equal(255, bmp.GetPixel(16 + 8, 8).A)
            Assert.Equal(0, bmp.GetPixel(2 * 16 + 8, 8).A)
        End Using
    End Sub

    <Fact>
    Public Sub ABuildThatCannotGoOnEndsWithAnError()
        ' 256 px の画像の色変換の値が数でない
        Dim prj As Project = MakeProject(1, New String() {"Red"})
        ' This is the single resource of the one layer that MakeProject adds.
        Dim lr As LayerResource = CType(CType(prj.Layers(0), Layer).LayerResources(0), LayerResource)
        lr.PixelVistaImage.FileName = "green.png"
        lr.PixelVistaImage.ColorChange = "True"
        ' With ColorChange on, a non-numeric RedPercent must make the build end with BuildError.
        lr.PixelVistaImage.RedPercent = "赤"
        Dim builder As New IconBuilder()
        BuildAndWait(builder, prj)
        Assert.True(builder.Result.BuildError)

        ' ビルドフォルダーの名前のファイルがあって、フォルダーを作れない
        lr.PixelVistaImage.ColorChange = "False"
        ' A plain file named build0 stands where the folder would go. Exactly one error must be
        ' reported.
        File.WriteAllText(strFolder & "build0", "")
        BuildAndWait(builder, prj)
        Assert.True(builder.Result.BuildError)
        Assert.Equal(1, builder.Result.Errors.Count)
    End Sub

    <Fact>
    Public Sub DecreaseColorKeepsUnderTwoHundredFortyColoursAndDropsTranslucentPixels()
        Dim full As New Bitmap(64, 64)
        For x As Integer = 0 To 63
            For y As Integer = 0 To 63
                ' Row 0 has alpha 100 and the other rows 255. The channels are x*4, y*4 and
                ' (x+y)*2, each reaching at most 252, so there are far more than 256 colours.
                full.SetPixel(x, y, Color.FromArgb(If(y = 0, 100, 255), x * 4, y * 4, (x + y) * 2))
            Next
        Next
        Dim reduced As Bitmap = New DecreaseColor().ToColor256(full)
        Dim colColors As New HashSet(Of Integer)
        For x As Integer = 0 To 63
            ' Row 0 is left out of the colour count. Instead, it is checked to come out fully
            ' transparent.
            For y As Integer = 1 To 63
                colColors.Add(reduced.GetPixel(x, y).ToArgb())
            Next
            Assert.Equal(0, reduced.GetPixel(x, 0).A)
        Next
        Assert.InRange(colColors.Count, 2, 239)
    End Sub

End Class
