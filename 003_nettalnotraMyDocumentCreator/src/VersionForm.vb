Imports net.talnotra.MyDocumentCreator.License

Partial Public Class VersionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set before RefreshLicense for license text to appear; while it is Nothing the label
    ''' stays empty and the button offers first registration.
    ''' </summary>
    Friend frmParent As MainForm = Nothing

    Private blnIsReregistration As Boolean = False

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub linklblTalnotra_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklblTalnotra.LinkClicked
        Try
            ' Opens the link label's own text through the shell.
            System.Diagnostics.Process.Start(CType(sender, Windows.Forms.LinkLabel).Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

    Private Sub VersionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblVersion.Text = "Version." & Application.ProductVersion.ToString

        lblCopyright.Text = "Copyright© 2004~2009 Sample Author all rights reserved."

    End Sub

    Public Sub RefreshLicense()

        Me.lblLicense.Text = ""
        Me.btnLicense.Text = "登録(&L)"

        If Me.frmParent IsNot Nothing Then
            frmParent.CheckLicenseRegistered()
            If frmParent.LicenseRegistered Then
                Me.lblLicense.Text = "この製品は次の方にライセンスされています : " & frmParent.UserName
                Me.btnLicense.Text = "変更(&L)"
                Me.blnIsReregistration = True
            Else
                Me.lblLicense.Text = "この製品は 試用期間中 です。ライセンス登録よろしくお願いします"
                Me.blnIsReregistration = False
            End If
        End If
    End Sub

    Private Sub btnLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLicense.Click
        ' ライセンス登録
        Dim frmLic As New RegisterLicenseForm
        frmLic.frmMain = Me.frmParent
        frmLic.IsReregistration = Me.blnIsReregistration
        ' Modal, so the refresh below runs only after the registration dialog has closed.
        frmLic.ShowDialog()
        frmLic.Dispose()
        Me.RefreshLicense()
    End Sub
End Class
