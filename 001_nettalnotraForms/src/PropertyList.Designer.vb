Partial Class PropertyList

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents vscrollMain As System.Windows.Forms.VScrollBar
    Friend WithEvents txtEdit As System.Windows.Forms.TextBox
    Friend WithEvents btnDialog As System.Windows.Forms.Button
    Friend WithEvents pnlDropDown As System.Windows.Forms.Panel
    Friend WithEvents cmbSelect As System.Windows.Forms.ComboBox
    Friend WithEvents myColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents picColor As System.Windows.Forms.PictureBox
    Friend WithEvents picSplit As System.Windows.Forms.PictureBox
    Friend WithEvents picSplitArea As System.Windows.Forms.PictureBox

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。  
    ' コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.vscrollMain = New System.Windows.Forms.VScrollBar
        Me.txtEdit = New System.Windows.Forms.TextBox
        Me.btnDialog = New System.Windows.Forms.Button
        Me.pnlDropDown = New System.Windows.Forms.Panel
        Me.cmbSelect = New System.Windows.Forms.ComboBox
        Me.myColorDialog = New System.Windows.Forms.ColorDialog
        Me.picColor = New System.Windows.Forms.PictureBox
        Me.picSplit = New System.Windows.Forms.PictureBox
        Me.picSplitArea = New System.Windows.Forms.PictureBox
        Me.pnlDropDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'vscrollMain
        '
        Me.vscrollMain.Dock = System.Windows.Forms.DockStyle.Right
        Me.vscrollMain.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.vscrollMain.Location = New System.Drawing.Point(353, 1)
        Me.vscrollMain.Name = "vscrollMain"
        Me.vscrollMain.Size = New System.Drawing.Size(18, 386)
        Me.vscrollMain.TabIndex = 0
        Me.vscrollMain.Visible = False
        '
        'txtEdit
        '
        Me.txtEdit.AutoSize = False
        Me.txtEdit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtEdit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtEdit.Location = New System.Drawing.Point(176, 112)
        Me.txtEdit.MaxLength = 0
        Me.txtEdit.Multiline = True
        Me.txtEdit.Name = "txtEdit"
        Me.txtEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEdit.Size = New System.Drawing.Size(62, 20)
        Me.txtEdit.TabIndex = 0
        Me.txtEdit.TabStop = False
        Me.txtEdit.Text = ""
        Me.txtEdit.Visible = False
        Me.txtEdit.WordWrap = False
        '
        'btnDialog
        '
        Me.btnDialog.BackColor = System.Drawing.SystemColors.Control
        Me.btnDialog.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDialog.ImageIndex = 0
        Me.btnDialog.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDialog.Location = New System.Drawing.Point(186, 194)
        Me.btnDialog.Name = "btnDialog"
        Me.btnDialog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDialog.Size = New System.Drawing.Size(16, 16)
        Me.btnDialog.TabIndex = 0
        Me.btnDialog.TabStop = False
        Me.btnDialog.Text = "..."
        Me.btnDialog.Visible = False
        '
        'pnlDropDown
        '
        Me.pnlDropDown.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmbSelect})
        Me.pnlDropDown.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.pnlDropDown.Location = New System.Drawing.Point(248, 148)
        Me.pnlDropDown.Name = "pnlDropDown"
        Me.pnlDropDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlDropDown.Size = New System.Drawing.Size(24, 16)
        Me.pnlDropDown.TabIndex = 0
        Me.pnlDropDown.Visible = False
        '
        'cmbSelect
        '
        Me.cmbSelect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbSelect.IntegralHeight = False
        Me.cmbSelect.Location = New System.Drawing.Point(-77, -3)
        Me.cmbSelect.Name = "cmbSelect"
        Me.cmbSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSelect.Size = New System.Drawing.Size(96, 20)
        Me.cmbSelect.TabIndex = 0
        Me.cmbSelect.TabStop = False
        '
        'picColor
        '
        Me.picColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picColor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picColor.Location = New System.Drawing.Point(164, 180)
        Me.picColor.Name = "picColor"
        Me.picColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picColor.Size = New System.Drawing.Size(24, 16)
        Me.picColor.TabIndex = 0
        Me.picColor.TabStop = False
        Me.picColor.Visible = False
        '
        'picSplit
        '
        Me.picSplit.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picSplit.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.picSplit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picSplit.Location = New System.Drawing.Point(132, 56)
        Me.picSplit.Name = "picSplit"
        Me.picSplit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSplit.Size = New System.Drawing.Size(4, 232)
        Me.picSplit.TabIndex = 0
        Me.picSplit.TabStop = False
        Me.picSplit.Visible = False
        '
        'picSplitArea
        '
        Me.picSplitArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picSplitArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picSplitArea.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.picSplitArea.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picSplitArea.Location = New System.Drawing.Point(186, 0)
        Me.picSplitArea.Name = "picSplitArea"
        Me.picSplitArea.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picSplitArea.Size = New System.Drawing.Size(4, 388)
        Me.picSplitArea.TabIndex = 0
        Me.picSplitArea.TabStop = False
        '
        'PropertyList
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picSplit, Me.picSplitArea, Me.pnlDropDown, Me.btnDialog, Me.picColor, Me.txtEdit, Me.vscrollMain})
        Me.DockPadding.All = 1
        Me.Name = "PropertyList"
        Me.Size = New System.Drawing.Size(372, 388)
        Me.pnlDropDown.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
