' A Button subclass that draws itself through a ThemeControlPaint object rather than the standard
' renderer. Mouse, click and enabled overrides track a Normal, Hot or Pressed state in myState,
' with blnCanClick marking a left press that can still become a click. Each change invalidates the
' control, and OnPaint maps that state plus Enabled, Focused and IsDefault to a ButtonState before
' passing text, font, alignments and image to DrawButton. When themes are unsupported and
' ClassicOverrides is False, painting falls back to Button's own drawing, and the ThemeChanged
' event from the paint object forces a repaint.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace ThemeControl

    <ToolboxBitmap(GetType(ThemeButton), "ThemeButton.bmp")> _
    Public Class ThemeButton
        Inherits Button
        Implements IThemeControl

        Public Sub New()
            ' UserPaint routes drawing to OnPaint instead of the system, and AllPaintingInWmPaint
            ' with DoubleBuffer paints background and face in one off-screen pass, which avoids
            ' flicker.
            Me.SetStyle(ControlStyles.UserPaint Or _
                ControlStyles.AllPaintingInWmPaint Or _
                ControlStyles.DoubleBuffer, True)

        End Sub

        ''' <summary>
        ''' The True default matches the DefaultValue attribute, so the designer only writes the
        ''' property out when it is False.
        ''' </summary>
        Protected blnClassicOverrides As Boolean = True
        ''' <summary>
        ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
        ''' </summary>
        <DefaultValue(GetType(Boolean), "True"), _
         Category("表示"), _
         Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
        Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
            Get
                Return Me.blnClassicOverrides
            End Get
            Set(ByVal Value As Boolean)
                Me.blnClassicOverrides = Value
            End Set
        End Property

        ''' <summary>
        ''' Shadows hides Button.FlatStyle; whatever value is assigned, the base control receives
        ''' Standard.
        ''' </summary>
        Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
            Get
                Return MyBase.FlatStyle
            End Get
            Set(ByVal Value As System.Windows.Forms.FlatStyle)
                MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
            End Set
        End Property

        ' State of the button (normal, hot, pressed...)
        Dim myState As ControlState = ControlState.Normal
        ' Is the click available?
        Dim blnCanClick As Boolean = False

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            ' Capture is released first to end the press, and the new state then depends on where
            ' the pointer is now: Hot if it is still over the client area, otherwise Normal.
            Me.Capture = False
            blnCanClick = False
            If ClientRectangle.Contains(PointToClient(MousePosition)) Then
                ' The mouse is on the control: Hot State
                myState = ControlState.Hot
            Else
                ' The mouse is elsewhere: Normal State
                myState = ControlState.Normal
            End If
            'Refresh
            Invalidate()

            ' Raise the click event
            MyBase.OnClick(e)

        End Sub

        ' Mouse is over the control
        Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)
            MyBase.OnMouseEnter(eventargs)
            ' Hot state
            myState = ControlState.Hot
            If myThemePaint.ThemeSupported Then
                'Refresh
                Invalidate()
            End If
        End Sub

        ' Mouse is down on the control
        Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
            MyBase.OnMouseDown(mevent)
            ' Only the left button starts a press; other buttons leave the state unchanged.
            If mevent.Button = MouseButtons.Left Then
                ' Left button is down
                ' Set the Click available
                blnCanClick = True
                ' Pressed state
                myState = ControlState.Pressed
                If myThemePaint.ThemeSupported Then
                    'Refresh
                    Invalidate()
                End If
            End If
        End Sub

        ' Mouse is moving on the control
        Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
            MyBase.OnMouseMove(mevent)
            ' Mouse coordinates are client-relative, so they test directly against
            ' ClientRectangle. Moving back inside while captured and Hot re-arms the press, and
            ' moving out while Pressed drops to Hot rather than Normal, so returning can press
            ' again.
            If ClientRectangle.Contains(mevent.X, mevent.Y) Then
                ' Mouse is over the control
                If myState = ControlState.Hot AndAlso Capture AndAlso Not blnCanClick Then
                    ' Set the Click available
                    blnCanClick = True
                    ' Pressed state
                    myState = ControlState.Pressed
                    If myThemePaint.ThemeSupported Then
                        'Refresh
                        Invalidate()
                    End If
                End If
            Else
                ' Mouse is outside of the control
                If myState = ControlState.Pressed Then
                    ' Click is impossible
                    blnCanClick = False
                    ' Hot State
                    myState = ControlState.Hot
                    If myThemePaint.ThemeSupported Then
                        'Refresh
                        Invalidate()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Leaving always resets to Normal, even in the middle of a press.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)
            MyBase.OnMouseLeave(eventargs)
            ' Normal state
            myState = ControlState.Normal
            If myThemePaint.ThemeSupported Then
                'Refresh
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Enabling or disabling resets to Normal, and OnPaint then chooses Disabled from the
        ''' Enabled flag.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ' Normal state
            myState = ControlState.Normal
            If myThemePaint.ThemeSupported Then
                'Refresh
                Invalidate()
            End If
        End Sub

        ' Object which draws the control
        Private WithEvents myThemePaint As New ThemeControlPaint
        ' Theme changed
        Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
            ' Unlike the mouse handlers, this repaints without checking ThemeSupported.
            Invalidate()
        End Sub

        ' Draw the control
        Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
            ' And evaluates both operands; the base painting is used only when themes are
            ' unsupported and ClassicOverrides is False.
            If Not myThemePaint.ThemeSupported And Not ClassicOverrides Then
                MyBase.OnPaint(pevent)
                Exit Sub
            End If
            ' Draw background
            OnPaintBackground(pevent)

            ' Draw control
            Dim btnState As ThemeControlPaint.ButtonState
            ' Only the Normal state consults Enabled and focus: an enabled, focused button in
            ' Normal draws as Defaulted, while Hot and Pressed draw the same whatever the focus.
            Select Case myState
                Case ControlState.Normal
                    If Enabled Then
                        If Focused Or IsDefault Then
                            btnState = ThemeControlPaint.ButtonState.Defaulted
                        Else
                            btnState = ThemeControlPaint.ButtonState.Normal
                        End If
                    Else
                        btnState = ThemeControlPaint.ButtonState.Disabled
                    End If
                Case ControlState.Hot
                    btnState = ThemeControlPaint.ButtonState.Hot
                Case ControlState.Pressed
                    btnState = ThemeControlPaint.ButtonState.Pressed
            End Select

            ' Get image from image or image list
            Dim image As Bitmap = Nothing
            ' Image takes precedence over ImageList, and an ImageIndex below 0 means no image is
            ' used.
            If Not Me.Image Is Nothing Then
                image = CType(Me.Image, Bitmap)
            ElseIf Not Me.ImageList Is Nothing AndAlso Me.ImageIndex >= 0 Then
                image = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
            End If

            ' Drawing is clipped to the invalidated area, while DrawButton still receives the
            ' whole control rectangle for its layout.
            pevent.Graphics.SetClip(pevent.ClipRectangle)

            ' Draw control
            myThemePaint.DrawButton(pevent.Graphics, _
                New Rectangle(0, 0, Me.Width, Me.Height), _
                btnState, Me.Focused, Me.Text, Me.Font, Me.TextAlign, _
                image, Me.ImageAlign)

        End Sub

        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            ' The parent's background shows through only when themes are supported and BackColor
            ' is exactly Transparent; otherwise the base fills with BackColor.
            If Not myThemePaint.ThemeSupported OrElse Not BackColor.Equals(Color.Transparent) Then
                ' Windows themes not supported, or
                ' the BackColor is not transparent
                ' --> Draw the standard background
                MyBase.OnPaintBackground(pevent)
            Else
                ' Draw parent background
                myThemePaint.DrawThemeParentBackground(Handle, pevent.Graphics, _
                    pevent.ClipRectangle)
            End If
        End Sub

    End Class
End Namespace
