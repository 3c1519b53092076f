<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.tlbMain = New net.talnotra.MyDocumentCreator.ThemeControl.ThemeToolBar
        Me.tbbNew = New System.Windows.Forms.ToolBarButton
        Me.tbbOpen = New System.Windows.Forms.ToolBarButton
        Me.tbbSave = New System.Windows.Forms.ToolBarButton
        Me.tbbSeparator1 = New System.Windows.Forms.ToolBarButton
        Me.tbbAddVariationLevel = New System.Windows.Forms.ToolBarButton
        Me.tbbAddColorVariation = New System.Windows.Forms.ToolBarButton
        Me.tbbAddLayer = New System.Windows.Forms.ToolBarButton
        Me.tbbAddLayerResource = New System.Windows.Forms.ToolBarButton
        Me.tbbSeparator2 = New System.Windows.Forms.ToolBarButton
        Me.tbbDuplicate = New System.Windows.Forms.ToolBarButton
        Me.tbbDelete = New System.Windows.Forms.ToolBarButton
        Me.tbbSeparator3 = New System.Windows.Forms.ToolBarButton
        Me.tbbBuild = New System.Windows.Forms.ToolBarButton
        Me.tbbRebuild = New System.Windows.Forms.ToolBarButton
        Me.tbbSeparator4 = New System.Windows.Forms.ToolBarButton
        Me.tbbVersion = New System.Windows.Forms.ToolBarButton
        Me.tvwProject = New System.Windows.Forms.TreeView
        Me.splMain = New System.Windows.Forms.Splitter
        Me.prpList = New net.talnotra.MyDocumentCreator.Forms.PropertyList
        Me.dlgOpenProject = New System.Windows.Forms.OpenFileDialog
        Me.dlgSaveProject = New System.Windows.Forms.SaveFileDialog
        Me.dlgImage = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'tlbMain
        '
        Me.tlbMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbNew, Me.tbbOpen, Me.tbbSave, Me.tbbSeparator1, Me.tbbAddVariationLevel, Me.tbbAddColorVariation, Me.tbbAddLayer, Me.tbbAddLayerResource, Me.tbbSeparator2, Me.tbbDuplicate, Me.tbbDelete, Me.tbbSeparator3, Me.tbbBuild, Me.tbbRebuild, Me.tbbSeparator4, Me.tbbVersion})
        Me.tlbMain.Divider = True
        Me.tlbMain.DropDownArrows = True
        Me.tlbMain.Location = New System.Drawing.Point(0, 0)
        Me.tlbMain.Name = "tlbMain"
        Me.tlbMain.ShowToolTips = True
        Me.tlbMain.Size = New System.Drawing.Size(760, 28)
        Me.tlbMain.TabIndex = 0
        Me.tlbMain.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.tlbMain.Wrappable = True
        '
        'tbbNew
        '
        Me.tbbNew.Name = "tbbNew"
        Me.tbbNew.Text = "新規"
        Me.tbbNew.ToolTipText = "新しいプロジェクトを作ります"
        '
        'tbbOpen
        '
        Me.tbbOpen.Name = "tbbOpen"
        Me.tbbOpen.Text = "開く"
        Me.tbbOpen.ToolTipText = "プロジェクトファイルを開きます"
        '
        'tbbSave
        '
        Me.tbbSave.Name = "tbbSave"
        Me.tbbSave.Text = "保存"
        Me.tbbSave.ToolTipText = "プロジェクトファイルに保存します"
        '
        'tbbSeparator1
        '
        Me.tbbSeparator1.Name = "tbbSeparator1"
        Me.tbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbAddVariationLevel
        '
        Me.tbbAddVariationLevel.Name = "tbbAddVariationLevel"
        Me.tbbAddVariationLevel.Text = "レベル追加"
        Me.tbbAddVariationLevel.ToolTipText = "バリエーションレベルを追加します"
        '
        'tbbAddColorVariation
        '
        Me.tbbAddColorVariation.Name = "tbbAddColorVariation"
        Me.tbbAddColorVariation.Text = "カラー追加"
        Me.tbbAddColorVariation.ToolTipText = "選択したバリエーションレベルにカラーバリエーションを追加します"
        '
        'tbbAddLayer
        '
        Me.tbbAddLayer.Name = "tbbAddLayer"
        Me.tbbAddLayer.Text = "レイヤ追加"
        Me.tbbAddLayer.ToolTipText = "レイヤを追加します"
        '
        'tbbAddLayerResource
        '
        Me.tbbAddLayerResource.Name = "tbbAddLayerResource"
        Me.tbbAddLayerResource.Text = "リソース追加"
        Me.tbbAddLayerResource.ToolTipText = "選択したレイヤにリソースを追加します"
        '
        'tbbSeparator2
        '
        Me.tbbSeparator2.Name = "tbbSeparator2"
        Me.tbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbDuplicate
        '
        Me.tbbDuplicate.Name = "tbbDuplicate"
        Me.tbbDuplicate.Text = "複製"
        Me.tbbDuplicate.ToolTipText = "選択した項目を複製します"
        '
        'tbbDelete
        '
        Me.tbbDelete.Name = "tbbDelete"
        Me.tbbDelete.Text = "削除"
        Me.tbbDelete.ToolTipText = "選択した項目を削除します"
        '
        'tbbSeparator3
        '
        Me.tbbSeparator3.Name = "tbbSeparator3"
        Me.tbbSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbBuild
        '
        Me.tbbBuild.Name = "tbbBuild"
        Me.tbbBuild.Text = "ビルド"
        Me.tbbBuild.ToolTipText = "アイコンをビルドします"
        '
        'tbbRebuild
        '
        Me.tbbRebuild.Name = "tbbRebuild"
        Me.tbbRebuild.Text = "リビルド"
        Me.tbbRebuild.ToolTipText = "ビルドフォルダーを空にしてからビルドします"
        '
        'tbbSeparator4
        '
        Me.tbbSeparator4.Name = "tbbSeparator4"
        Me.tbbSeparator4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbVersion
        '
        Me.tbbVersion.Name = "tbbVersion"
        Me.tbbVersion.Text = "バージョン情報"
        '
        'tvwProject
        '
        Me.tvwProject.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvwProject.HideSelection = False
        Me.tvwProject.Location = New System.Drawing.Point(0, 28)
        Me.tvwProject.Name = "tvwProject"
        Me.tvwProject.Size = New System.Drawing.Size(280, 492)
        Me.tvwProject.TabIndex = 1
        '
        'splMain
        '
        Me.splMain.Location = New System.Drawing.Point(280, 28)
        Me.splMain.Name = "splMain"
        Me.splMain.Size = New System.Drawing.Size(4, 492)
        Me.splMain.TabIndex = 2
        Me.splMain.TabStop = False
        '
        'prpList
        '
        Me.prpList.BackColor = System.Drawing.Color.White
        Me.prpList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.prpList.Location = New System.Drawing.Point(284, 28)
        Me.prpList.Name = "prpList"
        Me.prpList.Size = New System.Drawing.Size(476, 492)
        Me.prpList.TabIndex = 3
        '
        'dlgOpenProject
        '
        Me.dlgOpenProject.Filter = "プロジェクトファイル (*.xml)|*.xml|すべてのファイル (*.*)|*.*"
        Me.dlgOpenProject.Title = "プロジェクトを開く"
        '
        'dlgSaveProject
        '
        Me.dlgSaveProject.DefaultExt = "xml"
        Me.dlgSaveProject.Filter = "プロジェクトファイル (*.xml)|*.xml|すべてのファイル (*.*)|*.*"
        Me.dlgSaveProject.Title = "プロジェクトを保存"
        '
        'dlgImage
        '
        Me.dlgImage.Filter = "画像ファイル (*.png;*.bmp;*.gif;*.jpg)|*.png;*.bmp;*.gif;*.jpg|すべてのファイル (*.*)|*.*"
        Me.dlgImage.Title = "画像ファイルの指定"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 520)
        Me.Controls.Add(Me.prpList)
        Me.Controls.Add(Me.splMain)
        Me.Controls.Add(Me.tvwProject)
        Me.Controls.Add(Me.tlbMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MyDocumentCreator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlbMain As net.talnotra.MyDocumentCreator.ThemeControl.ThemeToolBar
    Friend WithEvents tbbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSeparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbAddVariationLevel As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbAddColorVariation As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbAddLayer As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbAddLayerResource As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbDuplicate As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSeparator3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbBuild As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbRebuild As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbSeparator4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbVersion As System.Windows.Forms.ToolBarButton
    Friend WithEvents tvwProject As System.Windows.Forms.TreeView
    Friend WithEvents splMain As System.Windows.Forms.Splitter
    Friend WithEvents prpList As net.talnotra.MyDocumentCreator.Forms.PropertyList
    Friend WithEvents dlgOpenProject As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgSaveProject As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dlgImage As System.Windows.Forms.OpenFileDialog
End Class
