' Draws a radio button through ThemeControlPaint, with hover and press feedback tracked by the
' control itself. The mouse overrides maintain myState (Normal, Hot or Pressed) and blnCanClick,
' which records that a left press began inside the control and is still live. OnPaint combines
' that state with Checked and Enabled into one of eight RadioButtonState values. It passes that
' value, along with focus, text, font, alignments and image, to DrawRadioButton. Mouse handlers
' invalidate only while theming is available.
Imports System.Drawing.Drawing2D
Namespace ThemeControl
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeRadioButton), "ThemeRadioButton.bmp")> Public Class ThemeRadioButton
    Inherits System.Windows.Forms.RadioButton
    Implements IThemeControl

#Region " 宣言領域 "

    ''' <summary>
    ''' クラシック描画時のオーバーライドを行うかを設定します。
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
    ''' <summary>
    ''' チェックボックスとテキストの間隔
    ''' </summary>
    Private Const intGap As Integer = 4

    Private myState As ControlState = ControlState.Normal
    Private blnCanClick As Boolean = False

#End Region

#Region " メソッド "

    ''' <remarks>FlatStyle = Standard</remarks>
    Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.FlatStyle)
            ' The assigned value is ignored; the base FlatStyle is always forced to Standard.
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

    ''' <summary>
    ''' ボタンの状態を変更
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)

        ' The state becomes Hot even if a button is already held; a later MouseMove with capture
        ' turns it back into Pressed.
        Call MyBase.OnMouseEnter(eventargs)

        '押されてはいるかもしれないが、マウスカーソルが内側にあるのでホットとしておく。
        myState = ControlState.Hot

        If myThemePaint.ThemeSupported = True Then

            '再描画
            Me.Invalidate()

        End If

    End Sub

    ''' <summary>
    ''' ボタンの状態を変更
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)

        Call MyBase.OnMouseDown(mevent)

        ' Only the left button starts a press. Other buttons leave the state unchanged but still
        ' trigger a repaint.
        If mevent.Button = Windows.Forms.MouseButtons.Left Then

            blnCanClick = True

            myState = ControlState.Pressed

        End If

        If myThemePaint.ThemeSupported = True Then

            '再描画
            Me.Invalidate()

        End If

    End Sub

    ''' <summary>
    ''' ボタンの状態を変更
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)

        Call MyBase.OnMouseMove(mevent)

        ' Tracks a held left button across the control's edge. Example: press inside gives
        ' Pressed. Dragging out gives Hot and clears blnCanClick. Dragging back in while Capture
        ' is still set gives Pressed and sets blnCanClick again.
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) = True Then
            If myState = ControlState.Hot Then
                '押されてはいないもののマウスがコントロール内にあり、マウスキャプチャもなされている状態
                If Me.Capture = True AndAlso blnCanClick = False Then
                    blnCanClick = True
                    myState = ControlState.Pressed
                End If

            End If

        Else

            blnCanClick = False
            myState = ControlState.Hot

        End If

        If myThemePaint.ThemeSupported = True Then

            '再描画
            Me.Invalidate()

        End If

    End Sub

    ''' <summary>
    ''' ボタンの状態を変更
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)

        ' The state is reset before the base call, so repaints and handlers raised from the base
        ' OnMouseUp already see Hot instead of Pressed.
        If blnCanClick = True Then
            If mevent.Button = Windows.Forms.MouseButtons.Left Then

                blnCanClick = False
                myState = ControlState.Hot

            End If

        End If

        If myThemePaint.ThemeSupported = True Then

            '再描画
            Me.Invalidate()

        End If

        Call MyBase.OnMouseUp(mevent)

    End Sub

    ''' <summary>
    ''' ボタンの状態を変更
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)

        Call MyBase.OnMouseLeave(eventargs)

        ' Leaving sets Normal without touching blnCanClick; that flag is cleared by a later
        ' MouseMove outside or by the left MouseUp.
        myState = ControlState.Normal

        ' Under classic custom drawing (no theme, ClassicOverrides True) these handlers do not
        ' invalidate, so hover and press changes appear only on a repaint caused elsewhere.
        If myThemePaint.ThemeSupported = True Then

            '再描画
            Me.Invalidate()

        End If

    End Sub

    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        '都合により基本クラスのメソッドを呼ぶ。
        If Me.myThemePaint.ThemeSupported = False And Me.ClassicOverrides = False Then
            ' Stock painting is used only without theme support and with ClassicOverrides False.
            ' Otherwise the background is painted explicitly first through the override below, so
            ' a Transparent BackColor shows the parent's themed background behind the button.
            Call MyBase.OnPaint(pevent)
            Exit Sub
        End If

        '背景の透過
        Call Me.OnPaintBackground(pevent)

        '状態により処理わけ
        Dim myControlState As ThemeControlPaint.RadioButtonState

        '状態を調べる
        Dim myCheckState As Boolean = False
        If Me.Checked = True Then myCheckState = True

        '状態により処理わけ
        If Not Me.Enabled OrElse myState = ControlState.Disabled Then
            '無効
            If myCheckState = True Then
                ' Disabled takes precedence over hover and press: Enabled False gives
                ' CheckedDisabled or UnCheckedDisabled whatever myState holds.
                myControlState = ThemeControlPaint.RadioButtonState.CheckedDisabled
            Else
                myControlState = ThemeControlPaint.RadioButtonState.UnCheckedDisabled
            End If
        Else
            '通常表示
            Select Case myState
                ' Example: enabled, Checked True and the left button held inside gives myState
                ' Pressed, which maps to CheckedPressed. Unchecked and merely hovering gives
                ' UnCheckedHot.
                Case ControlState.Hot
                    If myCheckState Then
                        myControlState = ThemeControlPaint.RadioButtonState.CheckedHot
                    Else
                        myControlState = ThemeControlPaint.RadioButtonState.UnCheckedHot
                    End If
                Case ControlState.Normal
                    If myCheckState Then
                        myControlState = ThemeControlPaint.RadioButtonState.CheckedNormal
                    Else
                        myControlState = ThemeControlPaint.RadioButtonState.UnCheckedNormal
                    End If
                Case ControlState.Pressed
                    If myCheckState Then
                        myControlState = ThemeControlPaint.RadioButtonState.CheckedPressed
                    Else
                        myControlState = ThemeControlPaint.RadioButtonState.UnCheckedPressed
                    End If
            End Select
        End If

        '画像がある場合の処理です。
        Dim myBitmap As Bitmap = Nothing
        ' Image takes priority over ImageList, and an ImageIndex below 0 means no list image. With
        ' neither source, Nothing is passed to DrawRadioButton.
        If Me.Image Is Nothing = False Then
            myBitmap = Me.Image
        ElseIf Me.ImageList Is Nothing = False AndAlso Me.ImageIndex >= 0 Then
            myBitmap = Me.ImageList.Images(Me.ImageIndex)
        End If

        'ラジオボタン描画
        Call myThemePaint.DrawRadioButton(pevent.Graphics, _
                                             New Rectangle(0, 0, Me.Width, Me.Height), _
                                             myControlState, _
                                             Me.Focused, _
                                             Me.Text, _
                                             Me.Font, _
                                             Me.TextAlign, myBitmap, Me.ImageAlign)

    End Sub

    ''' <summary>
    ''' テーマの背景を表示する場合、背景色がTransparentでなかったら、テーマの背景は表示されないので注意。
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

        'テーマ表示が無効の場合、背景色がTransparentでない場合、基本クラスのイベントを呼ぶ
        If Me.myThemePaint.ThemeSupported = False OrElse Not Me.BackColor.Equals(Color.Transparent) Then
            ' Only an exact Color.Transparent BackColor with theming available draws the parent's
            ' themed background; all other cases use the base fill.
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

        ' A theme change repaints the whole button with the current state.
        Me.Invalidate()

    End Sub
#End Region

    ''' <summary>
    ''' Created before any mouse or paint handler runs, since each of them reads ThemeSupported from
    ''' it.
    ''' </summary>
    Public Sub New()
        'VS.NET のウィンドウ フォーム デザイナで必要です。
        myThemePaint = New ThemeControlPaint

    End Sub

End Class
End Namespace
