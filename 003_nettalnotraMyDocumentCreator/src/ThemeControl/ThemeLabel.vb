' Paints a label through ThemeControlPaint: an optional image first, then the text over it, both
' laid out in the full control rectangle with their own alignment values. The image comes from
' Image or, failing that, from ImageList at ImageIndex. The text uses the control's own
' TextRenderingHint and disabled styling when Enabled is False. Classic fallback, transparent
' background and theme-change repaint follow the same pattern as the other themed controls, with
' one helper per control created in the constructor.
Imports System.Drawing.Drawing2D
Namespace ThemeControl
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeLabel), "ThemeLabel.bmp")> Public Class ThemeLabel
    Inherits System.Windows.Forms.Label
    Implements IThemeControl

#Region " 宣言領域 "

    ''' <summary>
    ''' クラシック描画時のオーバーライドを行うかを設定します。
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True

    ''' <summary>
    ''' テキスト描画のレンダリングモード
    ''' </summary>
    Protected myTextRenderingHint As System.Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault

#End Region

#Region " メソッド "

    <System.ComponentModel.Category("表示"), _
     System.ComponentModel.DefaultValue(GetType(Boolean), "True"), _
     System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return blnClassicOverrides
        End Get
        Set(ByVal Value As Boolean)
            blnClassicOverrides = Value
        End Set
    End Property

    <System.ComponentModel.Category("表示"), _
     System.ComponentModel.DefaultValue(GetType(System.Drawing.Text.TextRenderingHint), "SystemDefault"), _
     System.ComponentModel.Description("テキストのレンダリング モードを取得または設定します。")> _
    Public Property TextRenderingHint() As System.Drawing.Text.TextRenderingHint
        Get
            Return Me.myTextRenderingHint
        End Get
        Set(ByVal Value As System.Drawing.Text.TextRenderingHint)
            Me.myTextRenderingHint = Value
            ' Invalidating makes the new hint take effect at once, since OnPaint is the only place
            ' the hint is applied to a Graphics.
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region " イベント ハンドラ "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、クラシック表示をサポート外の時はクラシック描画を行うイベント（基本クラスのイベント）を呼ぶ
        If myThemePaint.ThemeSupported = False And Me.ClassicOverrides = False Then
            ' Stock Label painting is used only when theming is unavailable and ClassicOverrides
            ' is False; otherwise the image and text below are drawn through the helper even
            ' without theme support.
            MyBase.OnPaint(e)
            Exit Sub
        End If

        'グラフィックスを作成します。
        Dim g As Graphics = e.Graphics

        '画像がある場合の処理です。
        Dim myBitmap As Bitmap = Nothing
        ' Image takes priority over ImageList, and an ImageIndex below 0 means no list image. With
        ' neither source set, nothing is drawn here and only the text follows.
        If Me.Image Is Nothing = False Then
            myBitmap = Me.Image
        ElseIf Me.ImageList Is Nothing = False AndAlso Me.ImageIndex >= 0 Then
            myBitmap = Me.ImageList.Images(Me.ImageIndex)
        End If
        ' The image is drawn before the text so that the caption overlays it. The rendering hint
        ' is then set on e.Graphics, so it stays in effect for the rest of this paint pass.
        If Not myBitmap Is Nothing Then

            '表示
            Me.myThemePaint.DrawImage(g, New Rectangle(0, 0, Me.Width, Me.Height), myBitmap, Me.ImageAlign, False)

        End If

        'テキスト描画のレンダリングモードをセット
        g.TextRenderingHint = Me.myTextRenderingHint

        'テキスト表示
        Me.myThemePaint.DrawText(g, New Rectangle(0, 0, Me.Width, Me.Height), Me.Text, Me.ForeColor, Me.Font, Me.TextAlign, Not Me.Enabled)

    End Sub

    ''' <summary>
    ''' テーマの背景を表示する場合、背景色がTransparentでなかったら、テーマの背景は表示されないので注意。
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、背景色がTransparentでない場合、基本クラスのイベントを呼ぶ
        If Me.myThemePaint.ThemeSupported = False OrElse Not Me.BackColor.Equals(Color.Transparent) Then
            ' Only an exact Color.Transparent BackColor with theming available reaches the
            ' parent-background drawing; every other case uses the base fill.
            MyBase.OnPaintBackground(pevent)
            Return
        End If

        'コントロールの背景を描画
        Call Me.myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)

    End Sub

#End Region

#Region " ThemePaintの設定＆イベントハンドル "

    Private WithEvents myThemePaint As ThemeControlPaint

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged

        ' A theme change invalidates the whole control so image and text are redrawn with the new
        ' theme data.
        Me.Invalidate()

    End Sub
#End Region

    Public Sub New()
        'VS.NET のウィンドウ フォーム デザイナで必要です。
        myThemePaint = New ThemeControlPaint

    End Sub

End Class
End Namespace
