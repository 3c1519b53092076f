Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' ThemeLinkLabel の概要の説明です。
''' </summary>
<ToolboxBitmap(GetType(ThemeLinkLabel), "ThemeLinkLabel.bmp")> _
Public Class ThemeLinkLabel
    Inherits System.Windows.Forms.LinkLabel
    Implements IThemeControl

#Region "ClassicOveridesのオーバーライド"
    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("表示"), _
     Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
     DefaultValue(GetType(Boolean), "False")> _
    Public Overloads Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            ' The getter always returns False. This class has no OnPaint override, so the text and
            ' links are always painted by the base LinkLabel.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Any assignment throws, even an assignment of False, so this property is read-only in
            ' practice.
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property
#End Region

#Region "コンストラクタ"
    Public Sub New()
        MyBase.New()

        ' Creates the painter that OnPaintBackground uses and whose ThemeChanged event triggers a
        ' repaint.
        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "テーマが有効じゃない時に背景を描画し直す。"
    ''' <summary>
    ''' 背景描画のオーバーライド 背景透過の時のみオーバーライドによる描画を行います
    ''' </summary>
    ''' <param name="pevent">PaintEventArgs</param>
    ''' <remarks>背景が不透明の時は本来のOnPaintBackgroundを呼び出して本来の背景描画を行う</remarks>
    Protected Overrides Sub OnPaintBackground( _
         ByVal pevent As System.Windows.Forms.PaintEventArgs _
             )
        ' The extra work here happens only with theme support and a Transparent BackColor. In
        ' every other case the base background is drawn.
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

                Dim img As Bitmap = Nothing
                ' This outer test lets a set ImageList with ImageIndex below 0 through. In that
                ' case img stays Nothing and no image is drawn.
                If Me.Image Is Nothing = False Or Me.ImageList Is Nothing = False Then

                    If Me.Image IsNot Nothing Then
                        img = CType(Me.Image, Bitmap)
                    Else
                        If Me.ImageList IsNot Nothing AndAlso Me.ImageIndex >= 0 Then
                            img = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
                        End If
                    End If
                    If img Is Nothing = False Then
                        ' The image is drawn during the background pass, before the base OnPaint
                        ' draws the link text over it.
                        myThemePaint.DrawImage(pevent.Graphics, _
                        New Rectangle(0, 0, Me.Width, Me.Height), _
                        img, Me.ImageAlign, False)
                    End If

                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The field is declared after the members that use it. In VB, declaration order inside a class
    ''' does not matter.
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
    '再描画(イベント捕捉)
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        '再描画
        Me.Invalidate()
    End Sub

End Class
