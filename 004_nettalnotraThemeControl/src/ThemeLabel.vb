Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' ThemeLabel の概要の説明です。
''' </summary>
<ToolboxBitmap(GetType(ThemeLabel), "ThemeLabel.bmp")> _
Public Class ThemeLabel
    Inherits System.Windows.Forms.Label
    Implements IThemeControl

#Region "フィールド部分"
    ''' <summary>
    ''' The painter is created in the constructor. Its ThemeChanged event is handled by
    ''' myThemePaint_ThemeChanged, and its ThemeSupported value decides both paint paths.
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
    ''' <summary>
    ''' Backing field for ClassicOverrides. It defaults to True, so the custom drawing in OnPaint is
    ''' used unless this is set to False.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
#End Region

#Region "プロパティの定義"
    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("表示"), _
     Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
     DefaultValue(GetType(Boolean), "True")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return Me.blnClassicOverrides
        End Get
        Set(ByVal Value As Boolean)
            blnClassicOverrides = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing for an enum field gives its zero value, which for TextRenderingHint is SystemDefault
    ''' and matches the DefaultValue attribute.
    ''' </summary>
    Protected myTextRenderingHint As Drawing.Text.TextRenderingHint = Nothing
    ''' <summary>
    ''' テキストのレンダリング モードを取得または設定します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("表示"), DefaultValue(GetType(Drawing.Text.TextRenderingHint), "SystemDefault"), _
        Description("テキストのレンダリング モードを取得または設定します。")> _
    Public Property TextRenderingHint() As Drawing.Text.TextRenderingHint
        Get
            Return myTextRenderingHint
        End Get
        Set(ByVal Value As Drawing.Text.TextRenderingHint)
            myTextRenderingHint = Value
            ' The hint is applied only while painting, so a repaint is requested for the new value
            ' to show.
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region "コンストラクタ"
    Public Sub New()
        MyBase.New()

        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "テーマ有効時如何に関わらず描画する"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The base Label paints only when themes are unsupported and ClassicOverrides is False.
        ' Every other combination uses the painter.
        If myThemePaint.ThemeSupported = False And ClassicOverrides = False Then
            MyBase.OnPaint(e)
        Else
            Dim g As Graphics = e.Graphics
            Dim img As Bitmap = Nothing
            ' Image takes priority over ImageList. An ImageIndex below 0 means no image is taken
            ' from the list.
            If Me.Image Is Nothing = False Then
                img = CType(Me.Image, Bitmap)
            ElseIf Me.ImageList Is Nothing = False AndAlso Me.ImageIndex >= 0 Then
                img = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
            End If
            ' The image is drawn before the text, so the text lands on top of it.
            If img Is Nothing = False Then
                myThemePaint.DrawImage( _
                    g, New Rectangle(0, 0, Me.Width, Me.Height), _
                    img, Me.ImageAlign, False)
            End If
            ' The hint is set only on this custom path. When the base Label paints,
            ' TextRenderingHint has no effect.
            g.TextRenderingHint = myTextRenderingHint
            ' Enabled = False is passed as the disabled flag, so the painter renders the text in
            ' its disabled style when the label is disabled.
            myThemePaint.DrawText( _
                g, New Rectangle(0, 0, Me.Width, Me.Height), _
                Me.Text, Me.ForeColor, Me.Font, Me.TextAlign, Me.Enabled = False _
            )
        End If
    End Sub
#End Region

#Region "テーマが有効じゃない時に背景を描画し直す。"
    Protected Overrides Sub OnPaintBackground( _
         ByVal pevent As System.Windows.Forms.PaintEventArgs _
             )
        ' Without theme support the base background is used. With themes, a Transparent BackColor
        ' makes the painter copy the parent's background instead.
        If myThemePaint.ThemeSupported = False Then
            MyBase.OnPaintBackground(pevent)
        Else
            If Me.BackColor.Equals(Color.Transparent) = False Then
                MyBase.OnPaintBackground(pevent)
            Else
                myThemePaint.DrawThemeParentBackground( _
                    Me.Handle, pevent.Graphics, _
                    pevent.ClipRectangle _
                )
            End If
        End If
    End Sub
    ''' <summary>
    ''' Repaints the label so the next paint re-checks ThemeSupported.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        '再描画
        Me.Invalidate()
    End Sub
#End Region

End Class
