Imports System.IO
Imports System.Xml.Serialization
Imports net.talnotra.MyDocumentCreator.License

''' <summary>
''' メインウィンドウ: プロジェクトのツリーと、選択した項目のプロパティリスト
''' </summary>
Public Class MainForm

#Region " メンバー変数 "
    ''' <summary>
    ''' Used both as the settings application name and as the window title, so changing it also
    ''' changes where the settings are kept.
    ''' </summary>
    Private Const PRODUCT_NAME As String = "MyDocumentCreator"

    Private myProject As Project
    ''' <summary>
    ''' An empty string means the project has not been saved or opened yet; Save and Build test for
    ''' "" to decide whether to ask for a file name first.
    ''' </summary>
    Private strProjectFile As String = ""

    ''' <summary>
    ''' ツリーのノード → モデルの項目。BuildErrorForm.SetResult にも渡す。
    ''' </summary>
    Private colNodeToItem As New Hashtable

    ''' <summary>
    ''' Kept so that a newer build error window can close the previous one; it stays Nothing until
    ''' the first failed build.
    ''' </summary>
    Private frmBuildError As BuildErrorForm = Nothing

    Private myWindowBounds As UserOption.WindowBoundsOption
    Private myLicenseID As UserOption.StringOption
    Private myLicenseName As UserOption.StringOption
    Private myLicenseKey As UserOption.EncipheredStringOption
    ''' <summary>
    ''' Cached result of the last CheckLicenseRegistered; it is read through LicenseRegistered and
    ''' handed to the build options dialog.
    ''' </summary>
    Private blnLicenseRegistered As Boolean = False
#End Region

#Region " 初期化・終了 "
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' 設定（ウィンドウの位置とライセンス）
        Me.myWindowBounds = New UserOption.WindowBoundsOption( _
            New UserOption.VBApplicationSection(PRODUCT_NAME, "Window"), "MainForm", New Size(760, 560))
        ' Window bounds live in the "Window" section and the three licence values in "License",
        ' all under the product name.
        Dim secLicense As New UserOption.VBApplicationSection(PRODUCT_NAME, "License")
        Me.myLicenseID = New UserOption.StringOption(secLicense, "ID")
        Me.myLicenseName = New UserOption.StringOption(secLicense, "Name")
        ' The key uses an enciphered option, while the ID and name are plain string options.
        Me.myLicenseKey = New UserOption.EncipheredStringOption(secLicense, "Key", "nettalno", "MyDocCre")
        ' The stored licence is checked once at start-up, so LicenseRegistered is already correct
        ' before any build.
        Me.CheckLicenseRegistered()

        ' NewProject rebuilds the tree, so it must come after InitializeComponent has created the
        ' designer controls.
        Me.NewProject()
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Bounds = Me.myWindowBounds.Value
    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Only a normal window records its bounds, because a minimised or maximised window's
        ' Bounds is not its restorable size; the last normal bounds are still saved below.
        If Me.WindowState = FormWindowState.Normal Then
            Me.myWindowBounds.Value = Me.Bounds
        End If
        Me.myWindowBounds.SaveSetting()
    End Sub
#End Region

#Region " ライセンス "
    ''' <summary>
    ''' キーの検査を通った時だけ、ID・名前・キーを保存する。
    ''' </summary>
    Public Function RegisterLicense(ByVal id As String, ByVal name As String, ByVal key As String) As Boolean
        ' A failed check returns before anything is written, so an invalid entry never replaces
        ' the stored values.
        If Not LicenseKey.IsValid(id, name, key) Then Return False

        Me.myLicenseID.Value = id
        Me.myLicenseName.Value = name
        Me.myLicenseKey.Value = key
        Me.myLicenseID.SaveSetting()
        Me.myLicenseName.SaveSetting()
        Me.myLicenseKey.SaveSetting()

        ' The values just saved are read back and checked again, so the result reflects what is
        ' now in storage rather than the arguments.
        Me.CheckLicenseRegistered()
        Return Me.blnLicenseRegistered
    End Function

    ''' <summary>
    ''' 保存されているライセンスを読み込み、検査する。
    ''' </summary>
    Public Sub CheckLicenseRegistered()
        Me.myLicenseID.LoadSetting()
        Me.myLicenseName.LoadSetting()
        Me.myLicenseKey.LoadSetting()
        ' The three values go to IsValid together, and the result stays cached in
        ' blnLicenseRegistered until the next check.
        Me.blnLicenseRegistered = LicenseKey.IsValid(Me.myLicenseID.Value, Me.myLicenseName.Value, Me.myLicenseKey.Value)
    End Sub

    Public ReadOnly Property LicenseRegistered() As Boolean
        Get
            Return Me.blnLicenseRegistered
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            ' Returns the stored name even when the licence check failed.
            Return Me.myLicenseName.Value
        End Get
    End Property
#End Region

#Region " ツリー "
    ''' <summary>
    ''' モデルからツリーを作り直し、selectItem のノード（なければプロジェクト）を選択する。
    ''' </summary>
    Private Sub RefreshTree(Optional ByVal selectItem As Object = Nothing)
        ' Painting is suspended while the whole tree is rebuilt; the map is cleared along with the
        ' nodes because every node is recreated and the old keys would never be looked up again.
        Me.tvwProject.BeginUpdate()
        Me.tvwProject.Nodes.Clear()
        Me.colNodeToItem.Clear()

        ' Tree shape: the project, then its variation levels with their colour variations, then
        ' its layers with their resources, each resource with six image nodes; only image nodes
        ' get a label in Tag.
        Dim nodeProject As TreeNode = Me.AddNode(Me.tvwProject.Nodes, Me.myProject, Nothing)
        For Each vl As VariationLevel In Me.myProject.VariationLevels
            Dim nodeLevel As TreeNode = Me.AddNode(nodeProject.Nodes, vl, Nothing)
            For Each cv As ColorVariation In vl.ColorVariations
                Me.AddNode(nodeLevel.Nodes, cv, Nothing)
            Next
        Next
        For Each lyr As Layer In Me.myProject.Layers
            Dim nodeLayer As TreeNode = Me.AddNode(nodeProject.Nodes, lyr, Nothing)
            For Each lr As LayerResource In lyr.LayerResources
                Dim nodeRes As TreeNode = Me.AddNode(nodeLayer.Nodes, lr, Nothing)
                ' The label in Tag becomes the prefix of the node text, for example
                ' "ResizableImage a.png".
                Me.AddNode(nodeRes.Nodes, lr.ResizableImage, "ResizableImage")
                Me.AddNode(nodeRes.Nodes, lr.Pixel16Image, "Pixel16Image")
                Me.AddNode(nodeRes.Nodes, lr.Pixel24Image, "Pixel24Image")
                Me.AddNode(nodeRes.Nodes, lr.Pixel32Image, "Pixel32Image")
                Me.AddNode(nodeRes.Nodes, lr.Pixel48Image, "Pixel48Image")
                Me.AddNode(nodeRes.Nodes, lr.PixelVistaImage, "PixelVistaImage")
            Next
        Next
        Me.tvwProject.ExpandAll()
        Me.tvwProject.EndUpdate()

        ' This runs after EndUpdate; setting SelectedNode raises AfterSelect, which fills the
        ' property list. An item that is Nothing or no longer in the tree falls back to the
        ' project node.
        Dim nodeSelect As TreeNode = Me.FindNode(selectItem)
        If nodeSelect Is Nothing Then nodeSelect = nodeProject
        Me.tvwProject.SelectedNode = nodeSelect
    End Sub

    Private Function AddNode(ByVal nodes As TreeNodeCollection, ByVal item As Object, ByVal imageName As String) As TreeNode
        Dim node As New TreeNode
        node.Tag = imageName
        ' The node must be in the map before GetNodeText runs, because that method finds the item
        ' through the map.
        Me.colNodeToItem.Add(node, item)
        node.Text = Me.GetNodeText(node)
        nodes.Add(node)
        Return node
    End Function

    ''' <summary>
    ''' A linear search comparing by reference (Is), so a copy made by DuplicateItem is only ever
    ''' found as its own node.
    ''' </summary>
    Private Function FindNode(ByVal item As Object) As TreeNode
        If item Is Nothing Then Return Nothing
        For Each de As DictionaryEntry In Me.colNodeToItem
            If de.Value Is item Then Return CType(de.Key, TreeNode)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The label is chosen by item type; anything not matched is cast to ImageResource, so any new
    ''' model type shown in the tree needs its own branch here.
    ''' </summary>
    Private Function GetNodeText(ByVal node As TreeNode) As String
        Dim item As Object = Me.colNodeToItem(node)
        If TypeOf item Is Project Then
            Return "プロジェクト " & CType(item, Project).Name
        ElseIf TypeOf item Is VariationLevel Then
            Return "バリエーションレベル " & CType(item, VariationLevel).Level
        ElseIf TypeOf item Is ColorVariation Then
            With CType(item, ColorVariation)
                Return "カラー " & .Index & " " & .AdditionalName
            End With
        ElseIf TypeOf item Is Layer Then
            With CType(item, Layer)
                Return "レイヤ " & .ZOrder & " (レベル " & .VariationLevel & ")"
            End With
        ElseIf TypeOf item Is LayerResource Then
            Return "リソース " & CType(item, LayerResource).VariationIndex
        Else
            ' Only the last path part is shown: "C:\work\img\a.png" appears as "a.png" after the
            ' Tag label.
            Return CStr(node.Tag) & " " & Path.GetFileName(CType(item, ImageResource).FileName)
        End If
    End Function

    Private Function SelectedItem() As Object
        If Me.tvwProject.SelectedNode Is Nothing Then Return Nothing
        ' A Hashtable returns Nothing for a missing key, so an unmapped node gives Nothing rather
        ' than an error.
        Return Me.colNodeToItem(Me.tvwProject.SelectedNode)
    End Function

    ''' <summary>
    ''' 選択したノードから親をたどり、最初に見つかった type の項目を返す。
    ''' </summary>
    Private Function SelectedItemOf(ByVal type As Type) As Object
        ' Walks up from the selection: with an image node selected and type Layer, it passes the
        ' image and resource nodes and returns the layer; it returns Nothing when nothing is
        ' selected or no ancestor matches.
        Dim node As TreeNode = Me.tvwProject.SelectedNode
        Do While node IsNot Nothing
            If type.IsInstanceOfType(Me.colNodeToItem(node)) Then Return Me.colNodeToItem(node)
            node = node.Parent
        Loop
        Return Nothing
    End Function

    Private Function ParentItem(ByVal node As TreeNode) As Object
        ' Needs a node below the root, because the root's Parent is Nothing and cannot be used as
        ' a Hashtable key.
        Return Me.colNodeToItem(node.Parent)
    End Function

    Private Sub tvwProject_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwProject.AfterSelect
        Me.ShowProperties(e.Node)
    End Sub

    Private Sub ShowProperties(ByVal node As TreeNode)
        ' Clear は編集中の値を確定してから項目を消す
        Me.prpList.Clear()
        If node IsNot Nothing Then
            ' Every mapped item must implement IAppliedProperties, and each one fills the list
            ' with its own properties.
            CType(Me.colNodeToItem(node), IAppliedProperties).ApplyProperties(Me.prpList)
        End If
    End Sub

    ''' <summary>
    ''' 編集中の値を確定し、同じ項目を表示し直す。
    ''' </summary>
    Private Sub CommitEdit()
        ' There is no commit logic here; it relies on the Clear inside ShowProperties, so that
        ' saving, duplicating and building see the value still being typed.
        Me.ShowProperties(Me.tvwProject.SelectedNode)
    End Sub
#End Region

#Region " プロパティリスト "
    Private Sub prpList_ValueChanged(ByVal sender As Object, ByVal item As Forms.IPropertyItem) Handles prpList.ValueChanged
        ' An edit can change any label (name, index, level or file name), and the edited item is
        ' not mapped back to its node, so the text of every node is recomputed.
        For Each node As TreeNode In Me.colNodeToItem.Keys
            node.Text = Me.GetNodeText(node)
        Next
    End Sub

    Private Sub prpList_ShowDialog(ByVal sender As Object, ByVal item As Forms.IPropertyItem, ByRef value As String, ByRef cancel As Boolean) Handles prpList.ShowDialog
        ' The dialog opens at the current value; on OK the chosen path goes back through value,
        ' otherwise cancel is set.
        Me.dlgImage.FileName = item.Value
        If Me.dlgImage.ShowDialog(Me) = DialogResult.OK Then
            value = Me.dlgImage.FileName
        Else
            cancel = True
        End If
    End Sub
#End Region

#Region " コマンド "
    ''' <summary>
    ''' Buttons are compared by reference with the designer's button fields; a button without a
    ''' branch does nothing.
    ''' </summary>
    Private Sub tlbMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbMain.ButtonClick
        If e.Button Is Me.tbbNew Then
            Me.NewProject()
        ElseIf e.Button Is Me.tbbOpen Then
            If Me.dlgOpenProject.ShowDialog(Me) = DialogResult.OK Then Me.OpenProject(Me.dlgOpenProject.FileName)
        ElseIf e.Button Is Me.tbbSave Then
            If Me.strProjectFile = "" Then
                Me.SaveProjectAs()
            Else
                Me.SaveProject(Me.strProjectFile)
            End If
        ElseIf e.Button Is Me.tbbAddVariationLevel Then
            Me.AddVariationLevel()
        ElseIf e.Button Is Me.tbbAddColorVariation Then
            Me.AddColorVariation()
        ElseIf e.Button Is Me.tbbAddLayer Then
            Me.AddLayer()
        ElseIf e.Button Is Me.tbbAddLayerResource Then
            Me.AddLayerResource()
        ElseIf e.Button Is Me.tbbDuplicate Then
            Me.DuplicateItem()
        ElseIf e.Button Is Me.tbbDelete Then
            Me.DeleteItem()
        ElseIf e.Button Is Me.tbbBuild Then
            Me.BuildProject(False)
        ElseIf e.Button Is Me.tbbRebuild Then
            Me.BuildProject(True)
        ElseIf e.Button Is Me.tbbVersion Then
            Me.ShowVersion()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the file name makes the next Save ask for one, and RootFolder is set only when the
    ''' project is saved or opened.
    ''' </summary>
    Friend Sub NewProject()
        Me.myProject = New Project
        Me.strProjectFile = ""
        Me.RefreshTree()
        Me.Text = PRODUCT_NAME
    End Sub

    Friend Sub OpenProject(ByVal filename As String)
        Dim xs As New XmlSerializer(GetType(Project))
        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
            ' The model is replaced only after Deserialize returns, so a read or parse error
            ' leaves the current project and tree unchanged.
            Me.myProject = CType(xs.Deserialize(fs), Project)
        End Using
        Me.SetProjectFile(filename)
        Me.RefreshTree()
    End Sub

    Friend Sub SaveProject(ByVal filename As String)
        ' The pending edit is committed first, so the value still in the editor is written too.
        Me.CommitEdit()
        Dim xs As New XmlSerializer(GetType(Project))
        Using fs As New FileStream(filename, FileMode.Create, FileAccess.Write)
            xs.Serialize(fs, Me.myProject)
        End Using
        Me.SetProjectFile(filename)
    End Sub

    ''' <summary>
    ''' Returns False when the dialog is cancelled, which BuildProject uses to stop.
    ''' </summary>
    Private Function SaveProjectAs() As Boolean
        If Me.dlgSaveProject.ShowDialog(Me) <> DialogResult.OK Then Return False
        Me.SaveProject(Me.dlgSaveProject.FileName)
        Return True
    End Function

    ''' <summary>
    ''' RootFolder はシリアル化されないので、ファイルのフォルダー（区切り文字で終わる）を設定する。
    ''' </summary>
    Private Sub SetProjectFile(ByVal filename As String)
        Me.strProjectFile = filename
        ' For example, "proj.xml" in C:\work gives "C:\work\"; GetFullPath first resolves a
        ' relative name against the current directory.
        Me.myProject.RootFolder = Path.GetDirectoryName(Path.GetFullPath(filename)) & Path.DirectorySeparatorChar
        Me.Text = Path.GetFileName(filename) & " - " & PRODUCT_NAME
    End Sub

    Friend Sub AddVariationLevel()
        ' The Add methods return the new item, which RefreshTree then selects.
        Me.RefreshTree(Me.myProject.AddVariationLevel())
    End Sub

    Friend Sub AddColorVariation()
        ' Works from any node at or below a variation level, including one of its colours; if
        ' nothing suitable is selected, the command does nothing.
        Dim vl As VariationLevel = CType(Me.SelectedItemOf(GetType(VariationLevel)), VariationLevel)
        If vl Is Nothing Then Exit Sub
        Me.RefreshTree(vl.AddColorVariation())
    End Sub

    Friend Sub AddLayer()
        Me.RefreshTree(Me.myProject.AddLayer())
    End Sub

    Friend Sub AddLayerResource()
        Dim lyr As Layer = CType(Me.SelectedItemOf(GetType(Layer)), Layer)
        If lyr Is Nothing Then Exit Sub
        Me.RefreshTree(lyr.AddLayerResource())
    End Sub

    ''' <summary>
    ''' 選択した項目をコピーコンストラクタで複製し、同じリストに追加する。
    ''' </summary>
    Friend Sub DuplicateItem()
        Me.CommitEdit()
        Dim item As Object = Me.SelectedItem()
        Dim newItem As Object = Nothing
        If TypeOf item Is VariationLevel Then
            newItem = Me.myProject.AddVariationLevel(New VariationLevel(CType(item, VariationLevel)))
        ElseIf TypeOf item Is ColorVariation Then
            ' The parent node of a colour holds its variation level, so the copy goes into the
            ' same level; a resource's copy goes into its layer in the same way.
            newItem = CType(Me.ParentItem(Me.tvwProject.SelectedNode), VariationLevel).AddColorVariation(New ColorVariation(CType(item, ColorVariation)))
        ElseIf TypeOf item Is Layer Then
            newItem = Me.myProject.AddLayer(New Layer(CType(item, Layer)))
        ElseIf TypeOf item Is LayerResource Then
            newItem = CType(Me.ParentItem(Me.tvwProject.SelectedNode), Layer).AddLayerResource(New LayerResource(CType(item, LayerResource)))
        End If
        ' For project and image nodes newItem stays Nothing, so nothing is added and the tree is
        ' left as it is.
        If newItem IsNot Nothing Then Me.RefreshTree(newItem)
    End Sub

    ''' <summary>
    ''' 選択した項目をそのリストから削除する。
    ''' </summary>
    Friend Sub DeleteItem()
        Dim item As Object = Me.SelectedItem()
        If TypeOf item Is VariationLevel Then
            Me.myProject.VariationLevels.Remove(item)
        ElseIf TypeOf item Is ColorVariation Then
            CType(Me.ParentItem(Me.tvwProject.SelectedNode), VariationLevel).ColorVariations.Remove(item)
        ElseIf TypeOf item Is Layer Then
            Me.myProject.Layers.Remove(item)
        ElseIf TypeOf item Is LayerResource Then
            CType(Me.ParentItem(Me.tvwProject.SelectedNode), Layer).LayerResources.Remove(item)
        Else
            Exit Sub
        End If
        ' The selection still points at the removed item here, so its parent is looked up before
        ' the rebuild and becomes the new selection.
        Me.RefreshTree(Me.ParentItem(Me.tvwProject.SelectedNode))
    End Sub

    ''' <summary>
    ''' ビルド方法を決めてビルドする。ビルドには保存したプロジェクト（RootFolder）が要る。
    ''' </summary>
    Friend Sub BuildProject(ByVal rebuild As Boolean)
        Me.CommitEdit()
        If Me.strProjectFile = "" Then
            ' Cancelling Save As also cancels the build, because building needs a RootFolder,
            ' which only saving or opening sets.
            If Not Me.SaveProjectAs() Then Exit Sub
        End If

        Using frmHowTo As New HowToBuildForm
            ' Options are copied into the dialog and copied back only on OK, so cancelling leaves
            ' the project's options untouched; Exit Sub inside Using still disposes the dialog.
            With frmHowTo
                .Pixel16 = Me.myProject.Pixel16
                .Pixel24 = Me.myProject.Pixel24
                .Pixel32 = Me.myProject.Pixel32
                .Pixel48 = Me.myProject.Pixel48
                .PixelVista = Me.myProject.PixelVista
                .Color256 = Me.myProject.Color256
                .PngIntroduction = Me.myProject.PngIntroduction
                .PngPixel64 = Me.myProject.PngPixel64
                .PngPixel128 = Me.myProject.PngPixel128
                .PngIcon = Me.myProject.PngIcon
                .FineThumbnail = Me.myProject.FineThumbnail
                .VistaPng = Me.myProject.VistaPng
                ' オプションの後に設定する（未登録ならライセンス機能を既定値に戻して無効にする）
                .LicenseRegistered = Me.LicenseRegistered
                .IsRebuild = rebuild
                If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub

                Me.myProject.Pixel16 = .Pixel16
                Me.myProject.Pixel24 = .Pixel24
                Me.myProject.Pixel32 = .Pixel32
                Me.myProject.Pixel48 = .Pixel48
                Me.myProject.PixelVista = .PixelVista
                Me.myProject.Color256 = .Color256
                Me.myProject.PngIntroduction = .PngIntroduction
                Me.myProject.PngPixel64 = .PngPixel64
                Me.myProject.PngPixel128 = .PngPixel128
                Me.myProject.PngIcon = .PngIcon
                Me.myProject.FineThumbnail = .FineThumbnail
                Me.myProject.VistaPng = .VistaPng
            End With
        End Using
        ' IsRebuild is stored on the project only after the dialog is accepted, and BuildForm
        ' receives the whole project.
        Me.myProject.IsRebuild = rebuild

        Dim frmBuild As New BuildForm(Me.myProject)
        frmBuild.ShowDialog(Me)

        ' Result is read before the BuildForm is disposed below.
        If frmBuild.Result IsNot Nothing AndAlso frmBuild.Result.BuildError Then
            ' A previous error window is closed first, so at most one is open; the new one is
            ' shown modeless next to the main window.
            If Me.frmBuildError IsNot Nothing Then Me.frmBuildError.Close()
            Me.frmBuildError = New BuildErrorForm
            Me.frmBuildError.SetResult(frmBuild.Result, Me.colNodeToItem)
            Me.frmBuildError.Show(Me)
        End If
        frmBuild.Dispose()
    End Sub

    Friend Sub ShowVersion()
        Dim frmVersion As New VersionForm
        frmVersion.frmParent = Me
        frmVersion.RefreshLicense()
        frmVersion.ShowDialog(Me)
        frmVersion.Dispose()
    End Sub
#End Region

End Class
