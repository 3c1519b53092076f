''' <summary>
''' A dialog that passes the entered ID, name and key to the owning MainForm's RegisterLicense; on
''' success it closes and thanks the user, otherwise it shows a warning and stays open. frmMain must
''' be set before OK is clicked, and IsReregistration switches the window title between registering
''' and changing a license.
''' </summary>
Public Class RegisterLicenseForm

  Friend frmMain As MainForm
  Private blnIsReregistration As Boolean = False

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

    ' An empty name skips the registration call and falls through to the failure message, the same
    ' as a False result.
    If Me.txtName.Text.Length > 0 Then
      If Me.frmMain.RegisterLicense( _
          Me.txtID.Text, _
          Me.txtName.Text, _
          Me.txtKey.Text) = True _
          Then
        Me.Close()
        MsgBox("ライセンス登録ありがとうございます！全ての機能がご利用になれます。" + ControlChars.CrLf + "ライセンスキー等は大切に保管してください。", _
            MsgBoxStyle.Information _
        )
        ' Leaving here keeps the failure message below from also appearing after a successful
        ' registration.
        Exit Sub
      End If
    End If

    MsgBox("ライセンス登録できません！" + ControlChars.CrLf + "入力項目を再度ご確認ください。", _
            MsgBoxStyle.Exclamation _
    )

  End Sub

  ''' <summary>
  ''' The property is untyped; each set converts the value with CType and retitles the window.
  ''' </summary>
  Public Property IsReregistration()
    Set(ByVal Value)
      Me.blnIsReregistration = CType(Value, Boolean)

      If Me.blnIsReregistration = True Then
        Me.Text = "ライセンスの変更"
      Else
        Me.Text = "ライセンス登録"
      End If

    End Set
    Get
      Return Me.blnIsReregistration
    End Get
  End Property

  Private Sub LinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklblVector.LinkClicked, linklblTalnotra.LinkClicked

    Try
      ' The link label's own text is the target that gets started; any exception from starting it
      ' is ignored.
      System.Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
    Catch Exp As Exception

    End Try

  End Sub

End Class
