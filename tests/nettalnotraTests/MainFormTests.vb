Imports System.IO
Imports System.Reflection
Imports net.talnotra.MyDocumentCreator
Imports net.talnotra.MyDocumentCreator.IconPlus

Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own MainForm and temp
    ''' folder.
    ''' </summary>
    Private frmMain As MainForm
    Private strFolder As String

    Public Sub New()
        strFolder = Path.Combine(Path.GetTempPath(), "mdc" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strFolder)
        frmMain = New MainForm()
        frmMain.Show()
        ' プロパティリストの行の高さは最初の描画で決まる
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Closes and disposes the form first, then deletes the temp folder along with any build
    ''' output.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        frmMain.Close()
        frmMain.Dispose()
        Directory.Delete(strFolder, True)
    End Sub

#Region " ヘルパー "
    Private ReadOnly Property Tree() As TreeView
        Get
            Return frmMain.tvwProject
        End Get
    End Property

    ''' <summary>
    ''' MainForm のノード → 項目の表
    ''' </summary>
    Private Function NodeTable() As Hashtable
        ' Reads the private colNodeToItem Hashtable by reflection. The helpers below use it to map
        ' tree nodes back to model objects.
        Return CType(GetType(MainForm).GetField("colNodeToItem", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmMain), Hashtable)
    End Function

    Private Function ItemOf(ByVal node As TreeNode) As Object
        Return NodeTable()(node)
    End Function

    Private Function ProjectOf() As Project
        ' The root node's item is the Project.
        Return CType(ItemOf(Tree.Nodes(0)), Project)
    End Function

    Private Function NodeOf(ByVal item As Object) As TreeNode
        ' Calls the private FindNode by reflection. The delete test expects Nothing for an item
        ' that no longer has a node.
        Return CType(GetType(MainForm).GetMethod("FindNode", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmMain, New Object() {item}), TreeNode)
    End Function

    ''' <summary>
    ''' プロパティリストで名前の行を選び、編集を始める（クリックと同じ処理）。
    ''' </summary>
    Private Sub SelectProperty(ByVal name As String)
        Dim lst As MyDocumentCreator.Forms.PropertyList = frmMain.prpList
        Dim colView As ArrayList = CType(GetType(MyDocumentCreator.Forms.PropertyList).GetField("colViewItem", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lst), ArrayList)
        Dim idx As Integer = -1
        For i As Integer = 0 To colView.Count - 1
            ' Rows that are not IPropertyItem are skipped. If names repeat, the last match wins.
            If TypeOf colView(i) Is MyDocumentCreator.Forms.IPropertyItem AndAlso CType(colView(i), MyDocumentCreator.Forms.IPropertyItem).Name = name Then idx = i
        Next
        ' Fails with the property name as its message when no row matched, before SelectItemIndex
        ' is invoked.
        Assert.True(idx >= 0, name)
        GetType(MyDocumentCreator.Forms.PropertyList).GetMethod("SelectItemIndex", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lst, New Object() {idx})
    End Sub

    Private Sub SaveBitmap(ByVal name As String, ByVal size As Integer, ByVal col As Color)
        Using bmp As New Bitmap(size, size)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(col)
            End Using
            bmp.Save(strFolder & name, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' レベル 1（2 色: 前に付く）とレベル 2（3 サイズ: 後ろに付く）、常に表示するレイヤと、
    ''' レベルごとのレイヤのプロジェクトを MainForm で作り、保存する。
    ''' </summary>
    Private Function MakeProject() As Project
        ' Builds on the form's current project through its commands rather than on a new Project,
        ' so the tree is built alongside the model.
        Dim prj As Project = ProjectOf()
        prj.Name = "Folder"
        ' Add commands go to the latest level. The first two colours land in level 1, and the
        ' three added after the second AddVariationLevel land in level 2.
        frmMain.AddVariationLevel()
        frmMain.AddColorVariation()
        frmMain.AddColorVariation()
        frmMain.AddVariationLevel()
        For i As Integer = 1 To 3
            frmMain.AddColorVariation()
        Next
        Dim names()() As String = {New String() {"Red", "Blue"}, New String() {"S", "M", "L"}}
        For lv As Integer = 0 To 1
            Dim vl As VariationLevel = CType(prj.VariationLevels(lv), VariationLevel)
            For i As Integer = 0 To vl.ColorVariations.Count - 1
                With CType(vl.ColorVariations(i), ColorVariation)
                    .AdditionalName = names(lv)(i)
                    ' CStr of the Boolean gives "True" for level 0 and "False" for level 1. The
                    ' expected names therefore look like "Red Folder M".
                    .AdditionFront = CStr(lv = 0)
                End With
            Next
        Next

        SaveBitmap("base.png", 64, Color.Yellow)
        SaveBitmap("red.png", 64, Color.Red)
        SaveBitmap("blue.png", 64, Color.Blue)
        ' Layer 0 has no VariationLevel and uses base.png. Layers 1 and 2 are tied to levels "1"
        ' and "2", with one resource per variation: two and three.
        frmMain.AddLayer()
        frmMain.AddLayerResource()
        CType(CType(prj.Layers(0), Layer).LayerResources(0), LayerResource).ResizableImage.FileName = "base.png"
        For lv As Integer = 1 To 2
            frmMain.AddLayer()
            Dim lyr As Layer = CType(prj.Layers(lv), Layer)
            lyr.VariationLevel = CStr(lv)
            For i As Integer = 0 To If(lv = 1, 1, 2)
                frmMain.AddLayerResource()
                ' The first resource of each level layer uses red.png and the rest use blue.png.
                CType(lyr.LayerResources(i), LayerResource).ResizableImage.FileName = If(i = 0, "red.png", "blue.png")
            Next
        Next
        ' Saved into the temp folder. SavesAndOpensAProjectFile expects that folder back as
        ' RootFolder on reopening.
        frmMain.SaveProject(strFolder & "folder.xml")
        Return prj
    End Function

    ''' <summary>
    ''' HowToBuildForm で 24 ピクセルを外して OK、BuildForm は完了したら閉じる。
    ''' </summary>
    Private Sub Build(ByVal rebuild As Boolean)
        Using driver As New DialogDriver()
            driver.Handle(Of HowToBuildForm)(Sub(frm)
                                                  ' Runs on every tick while the form is visible. It
                                                  ' checks the rebuild flag, clears 24 px and presses
                                                  ' OK.
                                                  Assert.Equal(rebuild, frm.IsRebuild)
                                                  frm.chkPixel24.Checked = False
                                                  frm.btnOK.PerformClick()
                                              End Sub)
            ' 成功時は完了の表示を待つ（エラーなら BuildForm が自分で閉じる）
            driver.Handle(Of BuildForm)(Sub(frm) If frm.Text = "ビルド完了" Then frm.Close())
            ' BuildProject sits in its modal dialogs until the driver has closed them. Only then
            ' is the driver disposed.
            frmMain.BuildProject(rebuild)
        End Using
    End Sub
#End Region

    <Fact>
    Public Sub AddsDuplicatesAndDeletesItemsInTheTree()
        frmMain.AddVariationLevel()
        frmMain.AddColorVariation()
        frmMain.AddLayer()
        frmMain.AddLayerResource()
        Dim prj As Project = ProjectOf()
        Dim lyr As Layer = CType(prj.Layers(0), Layer)
        ' レイヤリソースには 6 つの画像のノード
        Assert.Equal(6, NodeOf(lyr.LayerResources(0)).Nodes.Count)

        Dim cv As ColorVariation = CType(CType(prj.VariationLevels(0), VariationLevel).ColorVariations(0), ColorVariation)
        cv.AdditionalName = "Red"
        Tree.SelectedNode = NodeOf(cv)
        ' Duplicating a colour must add a separate object with the same name after the original
        ' and select the copy's node.
        frmMain.DuplicateItem()
        Dim vl As VariationLevel = CType(prj.VariationLevels(0), VariationLevel)
        Assert.Equal(2, vl.ColorVariations.Count)
        Assert.NotSame(cv, vl.ColorVariations(1))
        Assert.Equal("Red", CType(vl.ColorVariations(1), ColorVariation).AdditionalName)
        Assert.Same(vl.ColorVariations(1), ItemOf(Tree.SelectedNode))

        Tree.SelectedNode = NodeOf(lyr)
        ' Duplicating a layer must also copy its one resource.
        frmMain.DuplicateItem()
        Assert.Equal(2, prj.Layers.Count)
        Assert.Equal(1, CType(prj.Layers(1), Layer).LayerResources.Count)

        Tree.SelectedNode = NodeOf(cv)
        ' After the delete the item has no node, and the selection falls back to the level that
        ' held it.
        frmMain.DeleteItem()
        Assert.Equal(1, vl.ColorVariations.Count)
        Assert.Null(NodeOf(cv))
        Assert.Same(vl, ItemOf(Tree.SelectedNode))
    End Sub

    <Fact>
    Public Sub EditedValuesReachTheModelAndTheNodeText()
        Tree.SelectedNode = Tree.Nodes(0)
        SelectProperty("Name")
        ' The text is only typed here. The test expects it to reach both the model and the node
        ' text once the next command has run.
        frmMain.prpList.txtEdit.Text = "Folder"
        frmMain.AddVariationLevel()
        Assert.Equal("Folder", ProjectOf().Name)
        Assert.Equal("プロジェクト Folder", Tree.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub DropDownAndColourItemsAreEditedUnderMono()
        frmMain.AddVariationLevel()
        frmMain.AddColorVariation()
        Dim cv As ColorVariation = CType(CType(ProjectOf().VariationLevels(0), VariationLevel).ColorVariations(0), ColorVariation)
        SelectProperty("AdditionFront")
        ' Index 1 of the drop-down must mean "True". It is expected to be committed by the time
        ' AddLayer has run.
        frmMain.prpList.cmbSelect.SelectedIndex = 1
        frmMain.AddLayer()
        Assert.Equal("True", cv.AdditionFront)

        frmMain.AddLayerResource()
        Dim img As ImageResource = CType(CType(ProjectOf().Layers(0), Layer).LayerResources(0), LayerResource).Pixel16Image
        Tree.SelectedNode = NodeOf(img)
        SelectProperty("ToColor")
        ' "#FF8000" must parse to (255, 128, 0). Moving the selection to the root commits the
        ' edit.
        frmMain.prpList.txtEdit.Text = "#FF8000"
        Tree.SelectedNode = Tree.Nodes(0)
        Assert.Equal(Color.FromArgb(255, 128, 0).ToArgb(), img.GetToColor().ToArgb())
    End Sub

    <Fact>
    Public Sub SavesAndOpensAProjectFile()
        Dim prj As Project = MakeProject()
        ' NewProject must replace the project object, so what OpenProject loads cannot be the
        ' saved instance.
        frmMain.NewProject()
        Assert.NotSame(prj, ProjectOf())

        frmMain.OpenProject(strFolder & "folder.xml")
        Dim opened As Project = ProjectOf()
        Assert.Equal("Folder", opened.Name)
        ' RootFolder must equal the folder of the opened file, trailing separator included.
        Assert.Equal(strFolder, opened.RootFolder)
        Assert.Equal(2, opened.VariationLevels.Count)
        Assert.Equal("L", CType(CType(opened.VariationLevels(1), VariationLevel).ColorVariations(2), ColorVariation).AdditionalName)
        Assert.Equal("blue.png", CType(CType(opened.Layers(2), Layer).LayerResources(1), LayerResource).ResizableImage.FileName)
    End Sub

    <Fact>
    Public Sub BuildsOneIconForEachCombinationWithTheChosenSizes()
        MakeProject()
        Build(False)

        Dim files() As String = Directory.GetFiles(strFolder & "build0").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        ' 2 colours × 3 sizes gives 6 icons, each named colour, project, then size.
        Assert.Equal(New String() {"Blue Folder L.ico", "Blue Folder M.ico", "Blue Folder S.ico", "Red Folder L.ico", "Red Folder M.ico", "Red Folder S.ico"}, files)
        Dim reader As New MultiIconReader(strFolder & "build0" & Path.DirectorySeparatorChar & "Red Folder M.ico")
        ' Distinct is used because one size can appear in several entries at different colour
        ' depths.
        Dim widths As List(Of Integer) = reader.Sizes.Cast(Of Size)().Select(Function(s) s.Width).Distinct().ToList()
        ' 256 は幅 0 で記録される。24 は選んでいない
        Assert.Equal(New Integer() {16, 32, 48, 256}, widths.OrderBy(Function(w) w).ToArray())
        ' 未登録なので 256 色のエントリが必ず入る（16, 32, 48 の 3 つ）
        Assert.Equal(7, reader.Count)
    End Sub

    <Fact>
    Public Sub RebuildEmptiesTheBuildFolderFirst()
        MakeProject()
        ' A stale file is placed in build0 first. The rebuild must remove it and leave exactly the
        ' 6 icons.
        Directory.CreateDirectory(strFolder & "build0")
        File.WriteAllText(strFolder & "build0" & Path.DirectorySeparatorChar & "old.txt", "x")
        Build(True)
        Assert.False(File.Exists(strFolder & "build0" & Path.DirectorySeparatorChar & "old.txt"))
        Assert.Equal(6, Directory.GetFiles(strFolder & "build0", "*.ico").Length)
    End Sub


    <Fact>
    Public Sub ABuildErrorIsListedAgainstItsNodeAndDoubleClickSelectsIt()
        MakeProject()
        Dim lr As LayerResource = CType(CType(ProjectOf().Layers(2), Layer).LayerResources(2), LayerResource)
        Tree.SelectedNode = NodeOf(lr)
        SelectProperty("VariationIndex")
        ' Level 2 has only three variations, so index 9 makes the build fail, and build0 must
        ' never be created.
        frmMain.prpList.txtEdit.Text = "9"
        Build(False)
        Assert.False(Directory.Exists(strFolder & "build0"))

        ' Exactly one error form must be open. It must be owned by MainForm and hold a single row.
        Dim frmError As BuildErrorForm = Application.OpenForms.OfType(Of BuildErrorForm)().Single()
        Assert.Same(frmMain, frmError.Owner)
        Dim row As ListViewItem = frmError.myListView.Items.Cast(Of ListViewItem)().Single()
        Assert.Equal("バリエーションレベル: 2 - インデックス: 9 は登録されていません", row.SubItems(1).Text)
        Assert.Equal("リソース 9", row.SubItems(2).Text)

        Tree.SelectedNode = Tree.Nodes(0)
        row.Selected = True
        ' OnDoubleClick is protected, so it is invoked by reflection. The root is selected first
        ' so the jump to the resource node can be seen.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmError.myListView, New Object() {EventArgs.Empty})
        Assert.Same(lr, ItemOf(Tree.SelectedNode))
        frmError.Close()
    End Sub

End Class
