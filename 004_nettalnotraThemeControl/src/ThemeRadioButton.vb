Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' ThemeRadioButton の概要の説明です。
''' </summary>
<ToolboxBitmap(GetType(ThemeRadioButton), "ThemeRadioButton.bmp")> _
Public Class ThemeRadioButton
    Inherits System.Windows.Forms.RadioButton
    Implements IThemeControl

#Region "フィールド部分"
    ''' <summary>
    ''' Backing field for ClassicOverrides. True means OnPaint draws the radio button itself even
    ''' when themes are unsupported.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
    Private WithEvents myThemePaint As ThemeControlPaint
    ''' <summary>
    ''' Holds the visual state. The mouse handlers set it to Normal, Hot or Pressed, and OnPaint
    ''' maps it, together with Checked, to a painter state.
    ''' </summary>
    Private myState As ControlState = ControlState.Normal   'ボタンの状態を保持する定数
    ''' <summary>
    ''' Set True by a left press, or by re-entering while captured. It is cleared by a left release
    ''' or by moving outside, and it decides whether a release returns the state to Hot.
    ''' </summary>
    Private blnCanClick As Boolean = False  '跳ね上げ時に、クリック処理を実行するか？を保持する変数
    Private Const intGap As Integer = 4   '枠とイメージの隙間のピクセル数を保持する変数
#End Region

#Region "コンストラクタ"
    Public Sub New()
        MyBase.New()

        myThemePaint = New ThemeControlPaint
    End Sub
#End Region

#Region "OveridesのFlatStyleとClassicOveridesの対応"
    ''' <summary>
    ''' フラットスタイルを返します。値の代入は無効です。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            ' The value passed is ignored and the base FlatStyle is forced to Standard.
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

#Region "マウス入、離時にコントロールを再描画"
    Protected Overloads Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseEnter(eventargs)
        ' Entering the control shows the hot look. As in the other handlers, a repaint is
        ' requested only when themes are supported.
        Me.myState = ControlState.Hot

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        ' Only the left button arms a click and sets Pressed. Other buttons leave the state
        ' unchanged but still repaint.
        If mevent.Button = MouseButtons.Left Then
            'キャプチャーをマウスを押したと判定するフラグをたてる
            Me.blnCanClick = True
            Me.myState = ControlState.Pressed
        End If

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(mevent)

        'マウスを押したまま、コントロール内に入って来た時の処理
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
            If Me.myState = ControlState.Hot Then
                ' The Hot check plus capture means only a drag that started as a press re-arms.
                ' Plain hovering with no button held leaves the state at Hot.
                If Me.Capture And Me.blnCanClick = False Then
                    Me.blnCanClick = True
                    Me.myState = ControlState.Pressed
                End If
            End If
        Else
            Me.blnCanClick = False
            Me.myState = ControlState.Hot
        End If
        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        'クリック判定
        If Me.blnCanClick Then
            If mevent.Button = MouseButtons.Left Then
                Me.blnCanClick = False
                Me.myState = ControlState.Hot
            End If
        End If

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
        ' The base call comes last, so myState is already updated when the base class handles the
        ' release.
        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overloads Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
        MyBase.OnMouseLeave(eventargs)
        ' Leaving always resets to Normal, even if the button is still held.
        Me.myState = ControlState.Normal

        If myThemePaint.ThemeSupported Then
            Me.Invalidate()
        End If
    End Sub
#End Region

#Region "ラジオボタンを描画する"
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        'テーマがサポートされていないときは、基本クラスに処理を委譲
        '独自描画がオフの時は、基本クラスに処理を委譲
        If myThemePaint.ThemeSupported = False And Me.ClassicOverrides = False Then
            ' Return skips all the custom drawing below, so the base class paints alone.
            MyBase.OnPaint(pevent)
            Return
        End If

        '背景の描画
        OnPaintBackground(pevent)

        '状態取得
        Dim radiobuttonstate As ThemeControlPaint.RadioButtonState
        Dim blnChecked As Boolean = False
        If Me.Checked = True Then
            blnChecked = True
        End If
        ' A disabled control overrides any mouse state. Only the checked flag then decides between
        ' the two disabled states.
        If Me.Enabled = False OrElse Me.myState = ControlState.Disabled Then
            If blnChecked = True Then
                radiobuttonstate = ThemeControlPaint.RadioButtonState.CheckedDisabled
            Else
                radiobuttonstate = ThemeControlPaint.RadioButtonState.UnCheckedDisabled
            End If
        Else
            ' Each mouse state is paired with Checked to pick one of six states. For example, Hot
            ' with Checked gives CheckedHot, and Pressed with Checked False gives
            ' UnCheckedPressed.
            Select Case Me.myState
                Case ControlState.Hot
                    If blnChecked = True Then
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.CheckedHot
                    Else
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.UnCheckedHot
                    End If
                Case ControlState.Normal
                    If blnChecked = True Then
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.CheckedNormal
                    Else
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.UnCheckedNormal
                    End If
                Case ControlState.Pressed
                    If blnChecked = True Then
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.CheckedPressed
                    Else
                        radiobuttonstate = ThemeControlPaint.RadioButtonState.UnCheckedPressed
                    End If
            End Select
        End If
        'イメージの取得
        Dim img As Bitmap = Nothing
        ' Image takes priority over ImageList, and an ImageIndex below 0 means no image is used.
        If Me.Image IsNot Nothing Then
            img = CType(Me.Image, Bitmap)
        Else
            If Me.ImageList IsNot Nothing AndAlso Me.ImageIndex >= 0 Then
                img = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
            End If
        End If

        'ラジオボタンの描画
        myThemePaint.DrawRadioButton( _
            pevent.Graphics, _
            New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height), _
            radiobuttonstate, Me.Focused, Me.Text, Me.Font, _
            Me.TextAlign, _
            img, Me.ImageAlign _
            )
    End Sub
#End Region

#Region "テーマが有効じゃない時に背景を描画し直す。"
    Protected Overrides Sub OnPaintBackground( _
        ByVal pevent As System.Windows.Forms.PaintEventArgs _
            )
        ' Without theme support the base background is used. With themes, only a Transparent
        ' BackColor uses the parent's background.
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
    ''' Repaints so OnPaint re-reads ThemeSupported after the theme changes.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        '再描画
        Me.Invalidate()
    End Sub
#End Region

End Class
