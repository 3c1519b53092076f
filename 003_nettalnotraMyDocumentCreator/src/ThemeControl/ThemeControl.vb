' Supplies a CheckBox and a ComboBox that paint themselves through a ThemeControlPaint helper,
' with each control holding its own instance. Both controls track the mouse in a private
' ControlState field from their mouse overrides and request repaints. The paint path then maps
' that state, together with Enabled and, for the check box, the check state, onto a themed part
' state. The check box draws everything in OnPaint, while the combo box lets the native control
' paint first and then draws its frame and button on the window DC after each WM_PAINT. A
' ThemeChanged event from the helper invalidates either control, and transparent backgrounds are
' filled from the parent's themed background.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace ThemeControl
    ''' <summary>
    ''' テーマに対応したCheckBoxを提供します。
    ''' </summary>
    <System.Drawing.ToolboxBitmap(GetType(ThemeCheckBox), "ThemeCheckBox.bmp")> _
    Public Class ThemeCheckBox
        Inherits CheckBox
        Implements IThemeControl

        'テーマ表示が無効な時も、クラシック表示を独自の描画で行うか
        Protected blnClassicOverrides As Boolean = True
        'CheckBoxの状態(Hot,Normalがテーマで使う)
        Private myState As ControlState = ControlState.Normal
        'Checkが外れたらFalseになる
        Private blnCanClick As Boolean = False

        'FlatStyleはシステム標準で行わない
        Overloads Property FlatStyle() As FlatStyle
            Get
                Return MyBase.FlatStyle
            End Get
            Set(ByVal value As FlatStyle)
                ' Any assigned value is discarded and the base property always receives Standard,
                ' so setting Flat and reading FlatStyle back still yields Standard.
                MyBase.FlatStyle = FlatStyle.Standard
            End Set
        End Property

        ''' <summary>
        ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
        ''' </summary>
        ''' <value>テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？をBooleanで指定します。</value>
        ''' <returns>テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を返します。</returns>
        <System.ComponentModel.DefaultValue(GetType(Boolean), "True"), System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), System.ComponentModel.Category("表示")> _
        Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
            Get
                ' Defaults to True through the field initializer; when False and themes are
                ' unavailable, OnPaint hands painting back to the base CheckBox.
                Return blnClassicOverrides
            End Get
            Set(ByVal value As Boolean)
                blnClassicOverrides = value
            End Set
        End Property

        ''' <summary>
        ''' Hot marks the pointer as over the control; OnPaint combines it with the check state, so
        ''' a checked box under the pointer is drawn as CheckedHot.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
            MyBase.OnMouseEnter(eventargs)

            'State の Hot 状態化
            myState = ControlState.Hot

            '必要なら再描画
            If myThemePaint.ThemeSupported Then
                Invalidate()
            End If
        End Sub
        ''' <summary>
        ''' Only a left press arms blnCanClick and shows the pressed look; other buttons leave the
        ''' state unchanged but still request a repaint.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
            MyBase.OnMouseDown(mevent)
            '左クリックならば、ClickイベントはTrue
            If mevent.Button = Windows.Forms.MouseButtons.Left Then
                blnCanClick = True
                'Checkが押されている
                myState = ControlState.Pressed
            End If

            '必要なら再描画
            If myThemePaint.ThemeSupported Then
                Invalidate()
            End If
        End Sub
        Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
            MyBase.OnMouseMove(mevent)

            ' Moves outside the client area arrive while the control holds capture during a press.
            ' Leaving shows Hot and disarms the click, and re-entering from Hot with capture
            ' re-arms it and shows Pressed, so dragging out and back restores the pressed look.
            If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
                '境界, Checkの上にマウスが乗った
                If myState = ControlState.Hot AndAlso Me.Capture AndAlso Not Me.blnCanClick Then
                    Me.blnCanClick = True
                    myState = ControlState.Pressed
                End If
            Else
                '境界外
                Me.blnCanClick = False
                myState = ControlState.Hot
            End If

            '必要なら再描画
            If myThemePaint.ThemeSupported Then
                Invalidate()
            End If
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
            ' The state is reset before the base handler runs. A release after dragging outside
            ' finds blnCanClick already False, so the state stays Hot.
            If Me.blnCanClick AndAlso mevent.Button = Windows.Forms.MouseButtons.Left Then
                'Click可
                Me.blnCanClick = False
                Me.myState = ControlState.Hot
            End If

            '必要なら再描画
            If myThemePaint.ThemeSupported Then
                Invalidate()
            End If
            MyBase.OnMouseUp(mevent)
        End Sub
        'MouseLeaveでは、Btnの状態はNormalとなる
        Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
            MyBase.OnMouseLeave(eventargs)
            myState = ControlState.Normal
            '必要なら再描画
            If myThemePaint.ThemeSupported Then
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Each control owns its own helper instance; WithEvents lets the ThemeChanged handler
        ''' below repaint when the theme changes.
        ''' </summary>
        Private WithEvents myThemePaint As New ThemeControlPaint
        Const intGap As Integer = 5

        ''' <summary>
        ''' Painting goes through the helper unless themes are unavailable and ClassicOverrides is
        ''' False; with ClassicOverrides True, the custom path runs even without theme support.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
            '同ディレクトリにおいてある、非公開ユーザーコントロール"ThemeControlPaint"を読み、指定のテーマで描画します。
            'もしsupportedでなく、クラシック描画がFalseに設定されている場合は、普通に描画します。
            If Not myThemePaint.ThemeSupported And ClassicOverrides = False Then
                MyBase.OnPaint(pevent)
                Exit Sub
            End If

            'まず背景を描く
            Me.OnPaintBackground(pevent)

            'Checkの状態を設定
            Dim state As ThemeControlPaint.CheckBoxState
            Dim image As Bitmap
            ' An Indeterminate box also reports Checked as True, and the Mixed branches are tested
            ' first below, so it is drawn as Mixed rather than Checked.
            Dim blnChecked As Boolean = False, blnMixed As Boolean = False
            If Me.Checked Then blnChecked = True
            If Me.CheckState = Windows.Forms.CheckState.Indeterminate Then blnMixed = True

            ' Disabled takes precedence over the mouse state, so a disabled, checked box under the
            ' pointer becomes CheckedDisabled, not CheckedHot.
            If Not Me.Enabled OrElse myState = ControlState.Disabled Then
                'Disabled
                If blnMixed Then
                    state = ThemeControlPaint.CheckBoxState.MixedDisabled
                ElseIf blnChecked Then
                    state = ThemeControlPaint.CheckBoxState.CheckedDisabled
                Else
                    state = ThemeControlPaint.CheckBoxState.UncheckedDisabled
                End If
            Else
                ' Each remaining ControlState is handled here; for example, Pressed with an
                ' unchecked box gives UncheckedPressed.
                Select Case myState
                    Case ControlState.Hot
                        If blnMixed Then
                            state = ThemeControlPaint.CheckBoxState.MixedHot
                        ElseIf blnChecked Then
                            state = ThemeControlPaint.CheckBoxState.CheckedHot
                        Else
                            state = ThemeControlPaint.CheckBoxState.UncheckedHot
                        End If
                    Case ControlState.Normal
                        If blnMixed Then
                            state = ThemeControlPaint.CheckBoxState.MixedNormal
                        ElseIf blnChecked Then
                            state = ThemeControlPaint.CheckBoxState.CheckedNormal
                        Else
                            state = ThemeControlPaint.CheckBoxState.UncheckedNormal
                        End If
                    Case ControlState.Pressed
                        If blnMixed Then
                            state = ThemeControlPaint.CheckBoxState.MixedPressed
                        ElseIf blnChecked Then
                            state = ThemeControlPaint.CheckBoxState.CheckedPressed
                        Else
                            state = ThemeControlPaint.CheckBoxState.UncheckedPressed
                        End If
                End Select
            End If

            ' Image takes priority over ImageList; with neither, or with ImageIndex below 0,
            ' Nothing is passed to DrawCheckBox.
            image = Nothing
            If Not Me.Image Is Nothing Then
                image = CType(Me.Image, Bitmap)
            ElseIf Not Me.ImageList Is Nothing AndAlso Me.ImageIndex >= 0 Then
                'ImageListがある
                image = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
            End If

            ' The rectangle spans the whole control from its own origin, and focus, text, font and
            ' both alignments are forwarded, so the helper receives every input the drawing
            ' depends on.
            myThemePaint.DrawCheckBox(pevent.Graphics, New Rectangle(0, 0, Me.Width, Me.Height), state, Me.Focused, Me.Text, Me.Font, Me.TextAlign, image, Me.ImageAlign)

        End Sub

        ''' <summary>
        ''' The parent's themed background is drawn through the window handle only when themes are
        ''' supported and BackColor is Transparent; an opaque color, or no theme support, uses the
        ''' base fill.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            'まずテーマで描画できるように設定されているかを調査
            If Not myThemePaint.ThemeSupported OrElse Not Me.BackColor.Equals(Color.Transparent) Then
                '描画が必須でないか、背景が透過でない
                MyBase.OnPaintBackground(pevent)
            Else
                myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
            End If
        End Sub

        'ThemeColorの描画が変わったときに呼ばれる
        Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
            ' A theme change invalidates the whole control, so the next OnPaint picks up the new
            ' look.
            Me.Invalidate()
        End Sub

    End Class

    ''' <summary>
    ''' テーマに対応したComboBoxを提供します。
    ''' </summary>
    <System.Drawing.ToolboxBitmap(GetType(ThemeComboBox), "ThemeComboBox.bmp")> _
    Public Class ThemeComboBox
        Inherits ComboBox
        Implements IThemeControl

        '注意:: ComboBoxDropDownStyleによって、再描画関係が異なる
        ' §1:  DropDownList:= 描画状態をmyStateが実際反映します。
        ' §2:  DropDown   := 描画状態とmyStateが大きく異なります

        Private WithEvents myThemePaint As New ThemeControlPaint
        '描画状態を決定するための変数
        '§1で使用
        Private myState As ControlState = ControlState.Normal

        ''' <summary>
        ''' Obtains a DC for the entire window, including the non-client area, which WndProc draws
        ''' over; every DC obtained here is returned through ReleaseDC.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowDC")> _
        Private Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="ReleaseDC")> _
        Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Win32 message identifiers that WndProc intercepts.
        ''' </summary>
        Private Enum WindowsMessage As Integer
            WM_LBUTTONDOWN = &H201
            WM_PAINT = &HF
        End Enum

        ''' <summary>
        ''' Without theme support, every message passes straight to the native combo box and no
        ''' custom drawing happens.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)

            ' テーマをサポートしていない場合、プレーンなコンボボックスと同じに扱います。
            ' This will handle the basic non-themed painting...
            If Not myThemePaint.ThemeSupported Then
                MyBase.WndProc(m)
                Exit Sub
            End If

            'Themeをサポートしていた場合
            ' Make the button repaint correctly on mouse down.
            Dim b As Rectangle = Me.DropDownButtonBounds
            ' A left press marks Pressed anywhere in DropDownList style. In DropDown style it does
            ' so only when the cursor is over the button rectangle, since the rest of that style
            ' is an editable text area. Only the button area is invalidated.
            If (m.Msg = WindowsMessage.WM_LBUTTONDOWN) Then
                If DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList OrElse _
                    (DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown AndAlso b.Contains(PointToClient(MousePosition))) _
                Then
                    myState = ControlState.Pressed
                    Me.Invalidate(b)
                End If
            End If

            ' Draw the edit's xp frame if needed.
            MyBase.WndProc(m)

            ' This runs after the base has painted, so the themed frame and button are drawn on
            ' top of the native output instead of being painted over by it.
            If (m.Msg = WindowsMessage.WM_PAINT) Then
                Dim hDC As IntPtr = GetWindowDC(Me.Handle)
                Dim g2 As Graphics = Graphics.FromHdc(hDC)

                'コントロールの状態を決定
                Dim paintMyState As ControlState
                ' Enabled overrides the tracked state, so a disabled control is drawn
                ' CBXS_DISABLED whatever myState holds.
                If Enabled Then
                    paintMyState = myState
                Else
                    paintMyState = ControlState.Disabled
                End If

                ' The frame and right strip are redrawn first, and then part 1 is drawn into the
                ' button bounds on top of them.
                DrawEditFrame(g2, b)

                'マウスの描画状態を決定し
                Dim comboboxstate As ThemeXP.UxThemeComboBoxStates
                Select Case paintMyState
                    Case ControlState.Disabled : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
                    Case ControlState.Hot : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
                    Case ControlState.Normal : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
                    Case ControlState.Pressed : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
                End Select
                '描画
                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, 1, comboboxstate, g2, b)

                ' Graphics を捨ててもウィンドウの DC は残るので、返す
                g2.Dispose()
                ' Disposing the Graphics does not return the window DC, so it is released
                ' separately after every paint.
                ReleaseDC(Me.Handle, hDC)
            End If
        End Sub

        ''' <summary>
        ''' Renders the combo box part 2 for the current state into an offscreen bitmap of the
        ''' control's size. It then copies that bitmap to g only through a region covering the
        ''' border and a right-hand strip, leaving the native text area untouched.
        ''' </summary>
        Private Sub DrawEditFrame(ByVal g As Graphics, ByVal dropdownBounds As Rectangle)

            ' Draw the xp edit frame if enabled.
            '; myStateがDropDownの場合、dropdownBoundsは必要ない。つまり、マウスがあろうとなかろうと、プッシュ後の表示以外で使われない。

            Dim canvas As New Bitmap(Width, Height)
            Dim cg As Graphics = Graphics.FromImage(canvas)
            '-------------------------------------------------------------------
            '              ≡   1.描画状態を決定する  ≡
            '-------------------------------------------------------------------
            'マウスの描画状態を決定し
            Dim comboboxstate As ThemeXP.UxThemeComboBoxStates

            Dim paintMyState As ControlState
            If Enabled Then
                paintMyState = myState
            Else
                paintMyState = ControlState.Disabled
            End If
            Select Case paintMyState
                Case ControlState.Disabled : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
                Case ControlState.Hot : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
                Case ControlState.Normal : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
                Case ControlState.Pressed : comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
            End Select

            'CBの背景を描画
            myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, 2, comboboxstate, cg, New Rectangle(0, 0, Width, Height))

            '-------------------------------------------------------------------
            '          ≡   2. 縁取りの幅を四方2ピクセルに設定  ≡
            '-------------------------------------------------------------------
            '縁取りの幅を四方2ピクセルに設定
            '  できればUxTheme.GetThemeMargins関数を使用したいところだけれども・・・。
            Dim frameSize As New Size(2, 2)
            ' With Width 121 and Height 21, the region covers rows 0–1 and 19–20, columns 0–1 and
            ' 119–120, and the strip at x 102–120, y 1–19. DropDownButtonBounds is then x 103–119,
            ' y 1–19, inside that strip.
            Dim leftRect As New Rectangle(0, 0, Width, frameSize.Height)
            Dim bg As New Region(leftRect)
            bg.Union(New Rectangle(0, Height - frameSize.Height, Width, frameSize.Height))
            bg.Union(New Rectangle(0, 0, frameSize.Width, Height))
            bg.Union(New Rectangle(Width - frameSize.Width, 0, frameSize.Width, Height))
            bg.Union(New Rectangle(Width - 19, 1, 19, Height - 2))

            ' The clip is set on the target Graphics so that DrawImage copies only the region;
            ' ResetClip then clears it before WndProc draws the button.
            g.Clip = bg

            g.DrawImage(canvas, 0, 0, Width, Height)

            ' This removes the clipping set above.
            g.ResetClip()

            '作業用の画像と領域を解放する
            cg.Dispose()
            canvas.Dispose()
            bg.Dispose()
        End Sub

        Protected ReadOnly Property DropDownButtonBounds() As Rectangle
            Get
                ' The geometry is derived only from the control size: 17 pixels wide, inset one
                ' pixel from the top, bottom and right edges.
                Dim bounds As New Rectangle(Width - 18, 1, 17, Height - 2)
                Return bounds
            End Get
        End Property

        Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
            Invalidate()
        End Sub

        '常に背景色を描画する
        '  (反転色が設定された時の処理)
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            ' Same rule as the check box: only a Transparent BackColor with theme support takes
            ' the parent's themed background.
            If Not myThemePaint.ThemeSupported OrElse Not BackColor.Equals(Color.Transparent) Then
                '描画が必須でないか、背景が透過でない
                MyBase.OnPaintBackground(pevent)
            Else
                myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
            End If
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            ' Only DropDownList style goes Hot on entry; DropDown style tracks hover over the
            ' button in OnMouseMove instead, and Simple style gets neither.
            MyBase.OnMouseEnter(e)
            '描画状態をHotに設定
            If Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList Then
                myState = ControlState.Hot
                If myThemePaint.ThemeSupported Then Invalidate(DropDownButtonBounds)
            End If
        End Sub

        ''' <summary>
        ''' The state switches only between Normal and Hot, so a Pressed state set in WndProc
        ''' survives pointer moves. Moving from the text area onto the button, at x from Width - 18,
        ''' turns Normal into Hot.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim b As Rectangle = DropDownButtonBounds
            If DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown Then
                If b.Contains(e.X, e.Y) Then
                    If myState = ControlState.Normal Then
                        myState = ControlState.Hot
                        If myThemePaint.ThemeSupported Then Invalidate(b)
                    End If
                ElseIf myState = ControlState.Hot Then
                    myState = ControlState.Normal
                    If myThemePaint.ThemeSupported Then Invalidate(b)
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Any release resets the state to Normal, including from Hot, so hover is not shown
            ' again until the next enter or move.
            MyBase.OnMouseUp(e)
            myState = ControlState.Normal
            If myThemePaint.ThemeSupported Then Invalidate(DropDownButtonBounds)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            MyBase.OnMouseLeave(e)
            ' Pressed survives leaving the control, so the button keeps its pressed look until a
            ' mouse up resets it.
            If myState <> ControlState.Pressed Then
                myState = ControlState.Normal
                If myThemePaint.ThemeSupported Then Invalidate(DropDownButtonBounds)
            End If
        End Sub

        'Classic描画時のオーバーライドはサポートされていない。
        ' <value>常にFalse</value> 
        ' <returns>常にFalse</returns> 
        <DefaultValue(GetType(Boolean), "False")> _
        <Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
        <System.ComponentModel.Category("表示")> _
        Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
            Get
                ' Always False, whatever has been assigned.
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' Every assignment throws, even False; DefaultValue False keeps the designer from
                ' writing an assignment for the default value.
                Throw New ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
            End Set
        End Property
    End Class
End Namespace
