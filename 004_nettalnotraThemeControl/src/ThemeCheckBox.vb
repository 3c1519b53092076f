Imports System.ComponentModel

''' <summary>
''' Check box painted through ThemeControlPaint; the drawn state combines myState with Checked and
''' CheckState.
''' </summary>
<ToolboxBitmapAttribute(GetType(ThemeCheckBox), "ThemeCheckBox.bmp")> _
Public Class ThemeCheckBox
    Inherits CheckBox
    Implements IThemeControl

#Region " Classic/Theme Drawing "
    ''' <summary>
    ''' Backing field for ClassicOverrides; because it starts True, OnPaint keeps its own drawing
    ''' even when theming is unavailable, and hands painting to the base CheckBox only when this is
    ''' False and theming is off.
    ''' </summary>
    Protected blnClassicOverrides As Boolean = True
#End Region

#Region " Custom Properties "
    Public Shadows Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            ' The assigned Value is discarded, so the property always reads back Standard whatever
            ' a caller or the designer sets.
            MyBase.FlatStyle = FlatStyle.Standard
        End Set
    End Property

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
    ''' Mouse-driven visual state read by OnPaint: Normal when the pointer is outside, Hot while it
    ''' is over the control, and Pressed during a left-button press inside it.
    ''' </summary>
    Private myState As ControlState = ControlState.Normal
    ''' <summary>
    ''' True only while a left press that began on the control is in progress inside it; OnMouseUp
    ''' returns to Hot only when this is set.
    ''' </summary>
    Private blnCanClick As Boolean = False
    Private Const intGap As Integer = 5

#End Region

#Region " Overrides "

    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)
        MyBase.OnMouseEnter(eventargs)
        ' Entering sets Hot even if a button is still held, and OnMouseMove can then raise it to
        ' Pressed.
        myState = ControlState.Hot
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        ' Only the left button moves the state to Pressed, so a right press leaves the hover look
        ' unchanged.
        If mevent.Button = MouseButtons.Left Then
            blnCanClick = True
            myState = ControlState.Pressed
        End If
        ' Repaints on any button press, not only on a left press.
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        If Me.ClientRectangle.Contains(mevent.X, mevent.Y) Then
            ' Restores the pressed look when the pointer comes back during a drag: left press
            ' inside gives Pressed, moving out gives Hot and clears blnCanClick, and moving back
            ' in while the control still has capture gives Pressed again.
            If myState = ControlState.Hot AndAlso Me.Capture = True AndAlso blnCanClick = False Then
                blnCanClick = True
                myState = ControlState.Pressed
            End If
        Else
            ' Unlike the button, any move outside sets Hot whatever the current state, and every
            ' move repaints.
            blnCanClick = False
            myState = ControlState.Hot
        End If
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' State is set before the base handler runs, so anything the base raises sees Hot already.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        ' A release with a different button, or after dragging out, leaves the state as
        ' OnMouseMove last set it.
        If blnCanClick AndAlso mevent.Button = MouseButtons.Left Then
            blnCanClick = False
            myState = ControlState.Hot
        End If
        If myThemePaint.ThemeSupported Then Me.Invalidate()
        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)
        MyBase.OnMouseLeave(eventargs)
        ' Leaving always resets to Normal, whatever press is in progress.
        myState = ControlState.Normal
        If myThemePaint.ThemeSupported Then Me.Invalidate()
    End Sub
#End Region

#Region " Theming Code "
    ''' <summary>
    ''' Declared WithEvents so myThemePaint_ThemeChanged can handle its ThemeChanged event.
    ''' </summary>
    Private WithEvents myThemePaint As New ThemeControlPaint

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        ' With theming off and ClassicOverrides False, the base CheckBox paints everything.
        If (Not myThemePaint.ThemeSupported) And (Not Me.ClassicOverrides) Then _
            MyBase.OnPaint(pevent) : Return

        ' The background is painted first so the check box, text and image are drawn over it.
        OnPaintBackground(pevent)

        Dim blnChecked As Boolean = False
        If Me.Checked Then blnChecked = True

        Dim blnMixed As Boolean = False
        If Me.CheckState = CheckState.Indeterminate Then blnMixed = True

        Dim checkboxstate As ThemeControlPaint.CheckBoxState

        ' The disabled look overrides any tracked hover or press state.
        If (Not Me.Enabled) OrElse myState = ControlState.Disabled Then
            ' Mixed is tested before Checked because Checked is also True when CheckState is
            ' Indeterminate.
            If blnMixed Then
                checkboxstate = ThemeControlPaint.CheckBoxState.MixedDisabled
            ElseIf blnChecked Then
                checkboxstate = ThemeControlPaint.CheckBoxState.CheckedDisabled
            Else
                checkboxstate = ThemeControlPaint.CheckBoxState.UnCheckedDisabled
            End If
        Else
            ' Each interaction state picks one of three glyphs, and Mixed again wins over Checked,
            ' so an Indeterminate box that is hovered maps to MixedHot.
            Select Case myState
                Case ControlState.Hot
                    If blnMixed Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.MixedHot
                    ElseIf blnChecked Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.CheckedHot
                    Else
                        checkboxstate = ThemeControlPaint.CheckBoxState.UnCheckedHot
                    End If
                Case ControlState.Normal
                    If blnMixed Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.MixedNormal
                    ElseIf blnChecked Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.CheckedNormal
                    Else
                        checkboxstate = ThemeControlPaint.CheckBoxState.UnCheckedNormal
                    End If
                Case ControlState.Pressed
                    If blnMixed Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.MixedPressed
                    ElseIf blnChecked Then
                        checkboxstate = ThemeControlPaint.CheckBoxState.CheckedPressed
                    Else
                        checkboxstate = ThemeControlPaint.CheckBoxState.UnCheckedPressed
                    End If
            End Select
        End If

        Dim image As Bitmap = Nothing
        ' An assigned Image takes precedence over ImageList; with no Image, the list is used only
        ' when ImageIndex is 0 or more, and otherwise no image is drawn.
        If Not (Me.Image Is Nothing) Then
            image = CType(Me.Image, Bitmap)
        ElseIf Not (Me.ImageList Is Nothing) AndAlso Me.ImageIndex >= 0 Then
            image = CType(Me.ImageList.Images(Me.ImageIndex), Bitmap)
        End If

        ' Everything is drawn into the full client rectangle from the origin; Focused is passed so
        ' the focus cue can be drawn, and TextAlign and ImageAlign position the text and image
        ' within it.
        myThemePaint.DrawCheckBox(pevent.Graphics, New Rectangle(0, 0, _
            Me.Width, Me.Height), checkboxstate, Me.Focused, Me.Text, Me.Font, _
            Me.TextAlign, image, Me.ImageAlign)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' Only a Transparent BackColor under theming makes the parent draw behind the control;
        ' otherwise the base fills with BackColor.
        If (Not myThemePaint.ThemeSupported) OrElse _
            (Not Me.BackColor.Equals(Color.Transparent)) Then _
        MyBase.OnPaintBackground(pevent) : Return

        ' The window handle lets the parent paint its own background into the clip rectangle, so
        ' the control appears transparent over it.
        myThemePaint.DrawThemeParentBackground(Me.Handle, _
            pevent.Graphics, pevent.ClipRectangle)
    End Sub

    ''' <summary>
    ''' Repaint whenever ThemeControlPaint reports a theme change.
    ''' </summary>
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        ' Invalidating schedules a full repaint, so the next OnPaint draws with the new theme.
        Me.Invalidate()
    End Sub

#End Region

End Class
