<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HowToBuildForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPixel48 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPixel32 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPixel24 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPixel16 As System.Windows.Forms.CheckBox
    Friend WithEvents chkColor256 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPngPixel128 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPngPixel64 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPngIntroduction As System.Windows.Forms.CheckBox
    Friend WithEvents chkPngIcon As System.Windows.Forms.CheckBox
    Friend WithEvents chkFineThumbnail As System.Windows.Forms.CheckBox
    Friend WithEvents chkPixelVista As System.Windows.Forms.CheckBox
    Friend WithEvents chkVistaPng As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HowToBuildForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkPixelVista = New System.Windows.Forms.CheckBox
        Me.chkPixel48 = New System.Windows.Forms.CheckBox
        Me.chkPixel32 = New System.Windows.Forms.CheckBox
        Me.chkPixel24 = New System.Windows.Forms.CheckBox
        Me.chkPixel16 = New System.Windows.Forms.CheckBox
        Me.chkColor256 = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkPngIcon = New System.Windows.Forms.CheckBox
        Me.chkPngIntroduction = New System.Windows.Forms.CheckBox
        Me.chkPngPixel128 = New System.Windows.Forms.CheckBox
        Me.chkPngPixel64 = New System.Windows.Forms.CheckBox
        Me.chkFineThumbnail = New System.Windows.Forms.CheckBox
        Me.chkVistaPng = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chkPixelVista)
        Me.GroupBox1.Controls.Add(Me.chkPixel48)
        Me.GroupBox1.Controls.Add(Me.chkPixel32)
        Me.GroupBox1.Controls.Add(Me.chkPixel24)
        Me.GroupBox1.Controls.Add(Me.chkPixel16)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(12, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(140, 222)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "アイコンサイズ"
        '
        'chkPixelVista
        '
        Me.chkPixelVista.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPixelVista.Location = New System.Drawing.Point(20, 104)
        Me.chkPixelVista.Name = "chkPixelVista"
        Me.chkPixelVista.Size = New System.Drawing.Size(108, 40)
        Me.chkPixelVista.TabIndex = 4
        Me.chkPixelVista.Text = "256 x 256 Pixel Windows Vista"
        '
        'chkPixel48
        '
        Me.chkPixel48.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPixel48.Location = New System.Drawing.Point(20, 84)
        Me.chkPixel48.Name = "chkPixel48"
        Me.chkPixel48.Size = New System.Drawing.Size(92, 20)
        Me.chkPixel48.TabIndex = 3
        Me.chkPixel48.Text = "48 x 48 Pixel"
        '
        'chkPixel32
        '
        Me.chkPixel32.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPixel32.Location = New System.Drawing.Point(20, 64)
        Me.chkPixel32.Name = "chkPixel32"
        Me.chkPixel32.Size = New System.Drawing.Size(92, 20)
        Me.chkPixel32.TabIndex = 2
        Me.chkPixel32.Text = "32 x 32 Pixel"
        '
        'chkPixel24
        '
        Me.chkPixel24.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPixel24.Location = New System.Drawing.Point(20, 44)
        Me.chkPixel24.Name = "chkPixel24"
        Me.chkPixel24.Size = New System.Drawing.Size(92, 20)
        Me.chkPixel24.TabIndex = 1
        Me.chkPixel24.Text = "24 x 24 Pixel"
        '
        'chkPixel16
        '
        Me.chkPixel16.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPixel16.Location = New System.Drawing.Point(20, 24)
        Me.chkPixel16.Name = "chkPixel16"
        Me.chkPixel16.Size = New System.Drawing.Size(92, 20)
        Me.chkPixel16.TabIndex = 0
        Me.chkPixel16.Text = "16 x 16 Pixel"
        '
        'chkColor256
        '
        Me.chkColor256.AutoSize = True
        Me.chkColor256.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkColor256.Location = New System.Drawing.Point(160, 24)
        Me.chkColor256.Name = "chkColor256"
        Me.chkColor256.Size = New System.Drawing.Size(174, 23)
        Me.chkColor256.TabIndex = 4
        Me.chkColor256.Text = "256色リソースを自動作成"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(359, 253)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(103, 31)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "ビルド(&B)"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(468, 253)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(103, 31)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "キャンセル"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chkPngIcon)
        Me.GroupBox2.Controls.Add(Me.chkPngIntroduction)
        Me.GroupBox2.Controls.Add(Me.chkPngPixel128)
        Me.GroupBox2.Controls.Add(Me.chkPngPixel64)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(160, 105)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(411, 133)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "画像出力"
        '
        'chkPngIcon
        '
        Me.chkPngIcon.AutoSize = True
        Me.chkPngIcon.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPngIcon.Location = New System.Drawing.Point(20, 100)
        Me.chkPngIcon.Name = "chkPngIcon"
        Me.chkPngIcon.Size = New System.Drawing.Size(226, 23)
        Me.chkPngIcon.TabIndex = 9
        Me.chkPngIcon.Text = "アイコンサイズ 半透明 PNG を出力"
        '
        'chkPngIntroduction
        '
        Me.chkPngIntroduction.AutoSize = True
        Me.chkPngIntroduction.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPngIntroduction.Location = New System.Drawing.Point(20, 20)
        Me.chkPngIntroduction.Name = "chkPngIntroduction"
        Me.chkPngIntroduction.Size = New System.Drawing.Size(138, 23)
        Me.chkPngIntroduction.TabIndex = 6
        Me.chkPngIntroduction.Text = "紹介用 PNG を出力"
        '
        'chkPngPixel128
        '
        Me.chkPngPixel128.AutoSize = True
        Me.chkPngPixel128.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPngPixel128.Location = New System.Drawing.Point(20, 76)
        Me.chkPngPixel128.Name = "chkPngPixel128"
        Me.chkPngPixel128.Size = New System.Drawing.Size(230, 23)
        Me.chkPngPixel128.TabIndex = 8
        Me.chkPngPixel128.Text = "128 x 128 Pixel 半透明 PNG を出力"
        '
        'chkPngPixel64
        '
        Me.chkPngPixel64.AutoSize = True
        Me.chkPngPixel64.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPngPixel64.Location = New System.Drawing.Point(20, 52)
        Me.chkPngPixel64.Name = "chkPngPixel64"
        Me.chkPngPixel64.Size = New System.Drawing.Size(216, 23)
        Me.chkPngPixel64.TabIndex = 7
        Me.chkPngPixel64.Text = "64 x 64 Pixel 半透明 PNG を出力"
        '
        'chkFineThumbnail
        '
        Me.chkFineThumbnail.AutoSize = True
        Me.chkFineThumbnail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkFineThumbnail.Location = New System.Drawing.Point(160, 47)
        Me.chkFineThumbnail.Name = "chkFineThumbnail"
        Me.chkFineThumbnail.Size = New System.Drawing.Size(404, 23)
        Me.chkFineThumbnail.TabIndex = 5
        Me.chkFineThumbnail.Text = "Windows XP の Explorer の縮小表示で綺麗に表示されるようにする"
        '
        'chkVistaPng
        '
        Me.chkVistaPng.AutoSize = True
        Me.chkVistaPng.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkVistaPng.Location = New System.Drawing.Point(160, 70)
        Me.chkVistaPng.Name = "chkVistaPng"
        Me.chkVistaPng.Size = New System.Drawing.Size(387, 23)
        Me.chkVistaPng.TabIndex = 12
        Me.chkVistaPng.Text = "Windows Vista 大・特大 表示用リソースを PNG 形式で圧縮する"
        '
        'HowToBuildForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 18)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(583, 296)
        Me.Controls.Add(Me.chkVistaPng)
        Me.Controls.Add(Me.chkFineThumbnail)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkColor256)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HowToBuildForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ビルド方法を決定してください"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
