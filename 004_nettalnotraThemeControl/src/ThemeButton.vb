' A Button that paints its whole face through a ThemeControlPaint instance instead of the standard
' rendering. The mouse overrides move a private ControlState between Normal, Hot and Pressed and
' invalidate the control. OnPaint then maps that state, together with the focus, default and
' enabled flags, to a ThemeControlPaint.ButtonState. It passes that state with the text, font,
' alignments and image to DrawButton. When ThemeSupported is False and ClassicOverrides is False,
' painting falls back to the base Button, and a ThemeChanged event from the painter forces a
' repaint.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

<ToolboxBitmapAttribute(GetType(ThemeButton), "ThemeButton.bmp")> _
Public Class ThemeButton
    Inherits Button
    Implements IThemeControl

    ''' <summary>
    ''' UserPaint with AllPaintingInWmPaint sends both background and face through the overrides
    ''' below, and DoubleBuffer composes them off-screen before they are shown.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.DoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' Hides the base property: reads pass through, but the setter ignores the assigned value and
    ''' always stores Standard.
    ''' </summary>
    Public Shadows Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            MyBase.FlatStyle = FlatStyle.Standard
        End Set
    End Property

#Region " Classic/Theme Drawing "
    ''' <summary>
    ''' Default True means the custom drawing in OnPaint runs even when ThemeSupported is False.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
#End Region

#Region " Custom Properties "


    <Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
    Category("表示"), DefaultValue(GetType(Boolean), "True")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return blnClassicOverrides
        End Get
        Set(ByVal Value As Boolean)
            blnClassicOverrides = Value
        End Set
    End Property
    ''' <summary>
    ''' Never set to Disabled in this class; OnPaint derives the disabled look from Enabled instead.
    ''' </summary>
    Private myState As ControlState = ControlState.Normal
    ''' <summary>
    ''' Set when a left press starts or the pointer re-enters while captured; cleared on click or
    ''' when the pointer is dragged out.
    ''' </summary>
    Private blnCanClick As Boolean = False

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Releases capture and picks Hot or Normal from the current cursor position before raising
    ''' Click, so the face is redrawn for where the pointer actually ends up.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Me.Capture = False
        blnCanClick = False
        If Me.ClientRectangle.Contains(Me.PointToClient(MousePosition)) Then
            myState = ControlState.Hot
        Else
            myState = ControlState.Normal
        End If
        Me.Invalidate()
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)
        MyBase.OnMouseEnter(eventargs)
        myState = ControlState.Hot
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        If mevent.Button = MouseButtons.Left Then
            blnCanClick = True
            myState = ControlState.Pressed
            If myThemePaint.ThemeSupported Then Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' While capture is held, leaving the client area demotes Pressed to Hot, and coming back in
    ''' from Hot restores Pressed, so the face looks pressed only while the pointer is over it.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
            If myState = ControlState.Hot AndAlso Me.Capture = True AndAlso blnCanClick = False Then
                blnCanClick = True
                myState = ControlState.Pressed
                If myThemePaint.ThemeSupported Then Me.Invalidate()
            End If
        Else
            If myState = ControlState.Pressed Then
                blnCanClick = False
                myState = ControlState.Hot
                If myThemePaint.ThemeSupported Then Me.Invalidate()
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)
        MyBase.OnMouseLeave(eventargs)
        myState = ControlState.Normal
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Enabling or disabling resets to Normal so that OnPaint re-reads Enabled and picks Disabled
    ''' or Normal/Defaulted.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        myState = ControlState.Normal
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

#End Region

#Region " Theming Code "
    Private WithEvents myThemePaint As New ThemeControlPaint

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        ' Fallback to the native Button drawing only when themes are unavailable and custom
        ' classic drawing is switched off; `And` evaluates both sides.
        If Not myThemePaint.ThemeSupported And Not Me.ClassicOverrides Then
            MyBase.OnPaint(pevent)
            Return
        End If

        OnPaintBackground(pevent)

        Dim buttonstate As ThemeControlPaint.ButtonState
        ' Only Normal consults Enabled, Focused and IsDefault: a focused enabled button at rest
        ' draws as Defaulted, and a disabled one as Disabled. Hot and Pressed map straight across.
        Select Case myState
            Case ControlState.Normal
                If Me.Enabled Then
                    If Me.Focused Or Me.IsDefault Then
                        buttonstate = ThemeControlPaint.ButtonState.Defaulted
                    Else
                        buttonstate = ThemeControlPaint.ButtonState.Normal
                    End If
                Else
                    buttonstate = ThemeControlPaint.ButtonState.Disabled
                End If
            Case ControlState.Hot
                buttonstate = ThemeControlPaint.ButtonState.Hot
            Case ControlState.Pressed
                buttonstate = ThemeControlPaint.ButtonState.Pressed
        End Select

        Dim image As Bitmap = Nothing
        ' Image takes precedence over ImageList; an ImageList entry is used only when ImageIndex
        ' is 0 or more.
        If Not (Me.Image Is Nothing) Then
            image = CType(Me.Image, Bitmap)
        ElseIf Not (Me.ImageList Is Nothing) AndAlso Me.ImageIndex >= 0 Then
            image = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
        End If

        pevent.Graphics.SetClip(pevent.ClipRectangle)

        myThemePaint.DrawButton(pevent.Graphics, New Rectangle(0, 0, _
            Me.Width, Me.Height), buttonstate, Me.Focused, Me.Text, Me.Font, _
            Me.TextAlign, image, Me.ImageAlign)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Parent background is drawn through the painter only when themes are supported and
        ' BackColor is Transparent; otherwise the base fills with BackColor.
        If (Not myThemePaint.ThemeSupported) OrElse _
            (Not Me.BackColor.Equals(Color.Transparent)) Then _
        MyBase.OnPaintBackground(pevent) : Return

        myThemePaint.DrawThemeParentBackground(Me.Handle, _
            pevent.Graphics, pevent.ClipRectangle)
    End Sub

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub

#End Region

End Class
