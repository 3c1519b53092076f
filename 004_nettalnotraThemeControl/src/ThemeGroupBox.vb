Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' ThemeGroupBox の概要の説明です。
''' </summary>
<ToolboxBitmap(GetType(ThemeGroupBox), "ThemeGroupBox.bmp")> _
Public Class ThemeGroupBox
    Inherits System.Windows.Forms.GroupBox
    Implements IThemeControl

#Region "フィールド部分"
    ''' <summary>
    ''' Backing field for ClassicOverrides. It starts as True, so OnPaint draws the box itself even
    ''' when themes are unsupported, unless the property is set to False.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
    ''' <summary>
    ''' WithEvents lets myThemePaint_ThemeChanged receive ThemeChanged. The constructor creates the
    ''' painter, and both paint overrides read ThemeSupported from it.
    ''' </summary>
    Private WithEvents myThemePaint As ThemeControlPaint
#End Region

#Region "コンストラクタ"
    Public Sub New()
        MyBase.New()

        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "フラットスタイルプロパティの禁止"
    ''' <summary>
    ''' フラットスタイルプロパティは常に標準(無効化)と設定されます。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            ' Whatever value is passed, the base FlatStyle is set to Standard, so any assignment
            ' through this property leaves Standard in place.
            MyBase.FlatStyle = FlatStyle.Standard
        End Set
    End Property
    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("表示"), _
     Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
     DefaultValue(GetType(Boolean), "True")> _
    Public Overloads Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return Me.blnClassicOverrides
        End Get
        Set(ByVal Value As Boolean)
            blnClassicOverrides = Value
        End Set
    End Property
#End Region

#Region "テーマ有効時如何に関わらず描画する"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Base drawing is used only when both conditions hold. For example, with themes
        ' unsupported but ClassicOverrides True, the custom branch still runs.
        If myThemePaint.ThemeSupported = False And ClassicOverrides = False Then
            MyBase.OnPaint(e)
        Else
            Dim myState As ThemeControlPaint.GroupBoxState
            myState = ThemeControlPaint.GroupBoxState.Normal
            ' Only two states are chosen here. Disabled replaces Normal when the control is
            ' disabled, and there is no hot or pressed state for the group box.
            If Me.Enabled = False Then
                myState = ThemeControlPaint.GroupBoxState.Disabled
            End If
            ' The full control size from (0,0) is passed together with the control itself. The
            ' painter draws both the frame and the caption Text in the control's Font.
            myThemePaint.DrawGroupBox( _
                e.Graphics _
                , New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height) _
                , Me, myState, Text, Me.Font)
        End If
    End Sub
#End Region

#Region "テーマが有効じゃない時に背景を描画し直す。"
    Protected Overrides Sub OnPaintBackground( _
         ByVal pevent As System.Windows.Forms.PaintEventArgs _
             )
        ' Without theme support the base background is always used. With themes, only a
        ' Transparent BackColor switches to drawing the parent's background.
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
    ''' Invalidate queues a full repaint, so the next OnPaint and OnPaintBackground read the new
    ''' ThemeSupported value.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        '再描画
        Me.Invalidate()
    End Sub
#End Region

End Class
