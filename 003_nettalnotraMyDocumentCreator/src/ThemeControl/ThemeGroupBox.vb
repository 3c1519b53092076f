' Draws a group box frame and caption through a ThemeControlPaint helper instead of the stock
' GroupBox painting. OnPaint picks a Normal or Disabled state from Enabled and passes the whole
' control rectangle, text and font to DrawGroupBox. OnPaintBackground fills from the parent's
' themed background only when theming is on and BackColor is Transparent. The helper is created in
' the constructor, and its ThemeChanged event triggers a full repaint.
Imports System.Drawing.Drawing2D
Namespace ThemeControl
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeGroupBox), "ThemeGroupBox.bmp")> Public Class ThemeGroupBox
    Inherits System.Windows.Forms.GroupBox
    Implements IThemeControl

#Region " 宣言領域 "

    ''' <summary>
    ''' クラシック描画時のオーバーライドを行うかを設定します。
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True

#End Region

#Region " メソッド "

    ''' <remarks>FlatStyle = Standardのみのようだ。</remarks>
    Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.FlatStyle)
            ' The assigned value is ignored and the base FlatStyle is always set to Standard, so
            ' reading the property after assigning Flat or Popup returns Standard.
            MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
        End Set
    End Property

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

#End Region

#Region " イベント ハンドラ "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、クラシック表示をサポート外の時はクラシック描画を行うイベント（基本クラスのイベント）を呼ぶ
        If myThemePaint.ThemeSupported = False And Me.ClassicOverrides = False Then
            ' Stock painting is used only when both conditions hold; with ClassicOverrides True,
            ' the DrawGroupBox path runs even without theme support.
            MyBase.OnPaint(e)
            Exit Sub
        End If

        'ボックスの状態
        Dim GroupBoxState As ThemeControlPaint.GroupBoxState

        '状態により処理わけ
        If Not Me.Enabled Then
            GroupBoxState = ThemeControlPaint.GroupBoxState.Disabled
        Else
            GroupBoxState = ThemeControlPaint.GroupBoxState.Normal
        End If

        'ボックス描画
        Call myThemePaint.DrawGroupBox(e.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), Me, GroupBoxState, Me.Text, Me.Font)

    End Sub

    ''' <summary>
    ''' テーマの背景を表示する場合、背景色がTransparentでなかったら、テーマの背景は表示されないので注意。
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、背景色がTransparentでない場合、基本クラスのイベントを呼ぶ
        If Me.myThemePaint.ThemeSupported = False OrElse Not Me.BackColor.Equals(Color.Transparent) Then
            ' Color.Equals is used, not an ARGB comparison, so only Color.Transparent itself
            ' selects the parent-background path; any other BackColor gets the base fill.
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

        Me.Invalidate()

    End Sub
#End Region

    ''' <summary>
    ''' The helper has to exist before the first paint, because OnPaint and OnPaintBackground
    ''' dereference it without a check.
    ''' </summary>
    Public Sub New()
        'VS.NET のウィンドウ フォーム デザイナで必要です。
        myThemePaint = New ThemeControlPaint

    End Sub

End Class
End Namespace
