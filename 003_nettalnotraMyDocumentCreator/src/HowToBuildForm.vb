''' <summary>
''' A modal options dialog for choosing how a build or rebuild is done. Each public option property
''' reads or writes a checkbox directly, so values set before the dialog is shown become its initial
''' state, and values read afterwards are what the user left ticked. The caller is expected to set
''' IsRebuild and LicenseRegistered, show the dialog, check DialogResult, and then read the option
''' properties. LicenseRegistered controls which checkboxes the user may change, and it also resets
''' some of them. No option value is cached in a field; the two flags are the only extra state.
''' </summary>
Public Class HowToBuildForm 

    '************************************************************************
    ' メソッド      : Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    '               : Handles btnCancel.Click
    ' 機能          : [キャンセル]ボタンをクリックすると Dialog をキャンセルする。
    '************************************************************************
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' With ShowDialog, assigning a DialogResult other than None ends the modal loop and hides
        ' the form. The form is not disposed, so the caller can still read its properties,
        ' although a cancelled result normally means they are ignored.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting OK is what lets the caller tell confirmation from cancellation, since both
        ' buttons hide the form.
        DialogResult = System.Windows.Forms.DialogResult.OK
        ' Hide also removes the form when it was shown without ShowDialog, where DialogResult
        ' alone would not close it.
        Me.Hide()
    End Sub

    '************************************************************************
    ' プロパティ    : Public Property Pixel16 As Boolean
    '************************************************************************
    Public Property Pixel16() As Boolean
        Get
            ' This getter and its siblings return the live checkbox state, so the value is only
            ' meaningful after the user has finished with the dialog or after a setter has run.
            Return chkPixel16.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPixel16.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property Pixel24 As Boolean
    '************************************************************************
    Public Property Pixel24() As Boolean
        Get
            Return chkPixel24.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPixel24.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property Pixel32 As Boolean
    '************************************************************************
    Public Property Pixel32() As Boolean
        Get
            Return chkPixel32.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPixel32.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property Pixel48 As Boolean
    '************************************************************************
    Public Property Pixel48() As Boolean
        Get
            Return chkPixel48.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPixel48.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property PixelVista As Boolean
    '************************************************************************
    Public Property PixelVista() As Boolean
        Get
            Return chkPixelVista.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPixelVista.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property Color256 As Boolean
    '************************************************************************
    Public Property Color256() As Boolean
        Get
            Return chkColor256.Checked
        End Get
        Set(ByVal value As Boolean)
            chkColor256.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property IsRebuild As Boolean
    '************************************************************************
    Private blnRebuild As Boolean = False
    ''' <summary>
    ''' Besides storing the flag, this property switches the window title and the OK caption between
    ''' rebuild and build wording. The designer's text stays in place until this setter is called at
    ''' least once.
    ''' </summary>
    Public Property IsRebuild() As Boolean
        Get
            Return blnRebuild
        End Get
        Set(ByVal value As Boolean)
            blnRebuild = value
            ' The "&B" in either caption keeps Alt+B as the OK button's access key in both modes.
            If blnRebuild = True Then
                Me.Text = "リビルド方法を決定してください"
                btnOK.Text = "リビルド(&B)"
            Else
                Me.Text = "ビルド方法を決定してください"
                btnOK.Text = "ビルド(&B)"
            End If
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property PngIcon As Boolean
    '************************************************************************
    Public Property PngIcon() As Boolean
        Get
            Return chkPngIcon.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPngIcon.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property PngPixel64 As Boolean
    '************************************************************************
    Public Property PngPixel64() As Boolean
        Get
            Return chkPngPixel64.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPngPixel64.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property PngPixel128 As Boolean
    '************************************************************************
    Public Property PngPixel128() As Boolean
        Get
            Return chkPngPixel128.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPngPixel128.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property PngIntroduction As Boolean
    '************************************************************************
    Public Property PngIntroduction() As Boolean
        Get
            Return chkPngIntroduction.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPngIntroduction.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property FineThumbnail As Boolean
    '************************************************************************
    Public Property FineThumbnail() As Boolean
        Get
            Return chkFineThumbnail.Checked
        End Get
        Set(ByVal value As Boolean)
            chkFineThumbnail.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property VistaPng As Boolean
    '************************************************************************
    Public Property VistaPng() As Boolean
        Get
            Return chkVistaPng.Checked
        End Get
        Set(ByVal value As Boolean)
            chkVistaPng.Checked = value
        End Set
    End Property

    '************************************************************************
    ' プロパティ    : Public Property LicenseRegistered As Boolean
    '************************************************************************
    Private blnLicenseRegistered As Boolean = False
    ''' <summary>
    ''' This controls the seven PNG, thumbnail and 256-colour checkboxes, but not the plain
    ''' pixel-size ones. Set it before assigning those seven options: for example, setting
    ''' LicenseRegistered to False and then PngIcon to True leaves PngIcon ticked but disabled, so
    ''' the later assignment wins over the reset.
    ''' </summary>
    Public Property LicenseRegistered() As Boolean
        Get
            Return blnLicenseRegistered
        End Get
        Set(ByVal value As Boolean)
            blnLicenseRegistered = value
            ' Unregistered mode forces fixed values. Color256 and FineThumbnail are turned on, and
            ' VistaPng, PngIntroduction, PngPixel64, PngPixel128 and PngIcon are turned off.
            ' Registering does not restore earlier ticks; it only re-enables the boxes with
            ' whatever state they hold.
            If blnLicenseRegistered = False Then
                '' 無効モードの時はデフォルトの値にする。
                Me.chkColor256.Checked = True
                Me.chkFineThumbnail.Checked = True
                Me.chkVistaPng.Checked = False
                Me.chkPngIntroduction.Checked = False
                Me.chkPngPixel64.Checked = False
                Me.chkPngPixel128.Checked = False
                Me.chkPngIcon.Checked = False
            End If
            '' ライセンスの有効無効によって、機能使用の可不可を設定する。
            Me.chkColor256.Enabled = blnLicenseRegistered
            ' Enabled follows the flag for each of the seven boxes on every set, so switching from
            ' False to True unlocks them and switching back locks them again.
            Me.chkFineThumbnail.Enabled = blnLicenseRegistered
            Me.chkVistaPng.Enabled = blnLicenseRegistered
            Me.chkPngIntroduction.Enabled = blnLicenseRegistered
            Me.chkPngPixel64.Enabled = blnLicenseRegistered
            Me.chkPngPixel128.Enabled = blnLicenseRegistered
            Me.chkPngIcon.Enabled = blnLicenseRegistered

        End Set
    End Property

    Private Sub HowToBuildForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
