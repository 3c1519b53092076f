' Keeps the stock LinkLabel text and link drawing. Under an active theme with a Transparent
' BackColor, it replaces the background with the parent's themed background and paints the label
' image during the background pass, before the base OnPaint draws the links over it. Custom
' classic drawing is not offered: ClassicOverrides is fixed at False.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Namespace ThemeControl
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeLinkLabel), "ThemeLinkLabel.bmp")> Public Class ThemeLinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Implements IThemeControl

#Region " メソッド "

    <System.ComponentModel.Category("表示"), _
     System.ComponentModel.DefaultValue(GetType(Boolean), "False"), _
     System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Any assignment throws, even False. Because the getter returns the declared default
            ' False, the designer has no non-default value to write for this property.
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property

#End Region

#Region " イベント ハンドル "
    ''' <summary>
    ''' テーマの背景を表示する場合、背景色がTransparentでなかったら、テーマの背景は表示されないので注意。
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、背景色がTransparentでない場合、基本クラスのイベントを呼ぶ
        If Me.myThemePaint.ThemeSupported = False OrElse Not Me.BackColor.Equals(Color.Transparent) Then
            ' On this path the override draws no image itself; everything is left to the base
            ' class.
            MyBase.OnPaintBackground(pevent)
            Return
        End If

        'コントロールの背景を描画
        Call Me.myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)

        '画像を表示する場合の設定
        Dim myBitmap As Bitmap = Nothing
        If Me.Image Is Nothing = False Then
            myBitmap = Me.Image
        ElseIf Me.ImageList Is Nothing = False AndAlso Me.ImageIndex >= 0 Then
            ' Image wins over ImageList, and an ImageIndex below 0 means no list image, so no
            ' image is drawn.
            myBitmap = Me.ImageList.Images(Me.ImageIndex)
        End If
        If Not myBitmap Is Nothing Then

            '表示
            Me.myThemePaint.DrawImage(pevent.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), myBitmap, Me.ImageAlign, False)

        End If

    End Sub

#End Region

#Region " ThemePaintの設定＆イベントハンドル "

    Private WithEvents myThemePaint As ThemeControlPaint

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged

        ' A theme change repaints both the background and the base link text.
        Me.Invalidate()

    End Sub
#End Region

    Public Sub New()
        'VS.NET のウィンドウ フォーム デザイナで必要です。
        myThemePaint = New ThemeControlPaint

    End Sub

End Class
End Namespace
