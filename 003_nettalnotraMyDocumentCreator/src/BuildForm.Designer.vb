<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BuildForm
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

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents myProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents chkAutoClose As System.Windows.Forms.CheckBox
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BuildForm))
        Me.myProgressBar = New System.Windows.Forms.ProgressBar
        Me.lblInfo = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.chkAutoClose = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'myProgressBar
        '
        Me.myProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.myProgressBar.Location = New System.Drawing.Point(20, 24)
        Me.myProgressBar.Name = "myProgressBar"
        Me.myProgressBar.Size = New System.Drawing.Size(421, 20)
        Me.myProgressBar.TabIndex = 1
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(24, 60)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(116, 18)
        Me.lblInfo.TabIndex = 2
        Me.lblInfo.Text = "ビルドしています..."
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(345, 91)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 31)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "キャンセル"
        '
        'chkAutoClose
        '
        Me.chkAutoClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoClose.AutoSize = True
        Me.chkAutoClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAutoClose.Location = New System.Drawing.Point(20, 96)
        Me.chkAutoClose.Name = "chkAutoClose"
        Me.chkAutoClose.Size = New System.Drawing.Size(297, 23)
        Me.chkAutoClose.TabIndex = 4
        Me.chkAutoClose.Text = "ビルド完了後、自動的にこのウィンドウを閉じる"
        '
        'BuildForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 18)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(457, 134)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkAutoClose)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.myProgressBar)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BuildForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ビルド中"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
