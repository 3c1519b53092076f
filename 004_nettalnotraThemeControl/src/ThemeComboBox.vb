' A ComboBox that keeps the native control's painting and, after each WM_PAINT, draws themed parts
' on top through a window device context: first the outer frame, then the drop-down arrow. A
' private ControlState, moved by the mouse overrides and by left-button-down messages, selects the
' ThemeXP combo box state for both parts. Disabled is forced whenever the control is not Enabled.
' All of this is skipped when ThemeSupported is False, leaving the native look. Custom classic
' drawing is not offered: ClassicOverrides always reads False and refuses writes.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

<ToolboxBitmapAttribute(GetType(ThemeComboBox), "ThemeComboBox.bmp")> _
Public Class ThemeComboBox
    Inherits ComboBox
    Implements IThemeControl

    ''' <summary>
    ''' A window DC covers the whole window, including the non-client area, with its origin at the
    ''' window's top-left; each one obtained must be handed back through ReleaseDC.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowDC")> _
    Private Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseDC")> _
    Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Selects the state for both the frame and the arrow; Pressed is set on left-button-down in
    ''' WndProc and cleared to Normal by OnMouseUp.
    ''' </summary>
    Private myState As ControlState = ControlState.Normal

#Region " Overrides "
    Private Enum WindowsMessage As Integer
        WM_LBUTTONDOWN = &H201
        WM_PAINT = &HF
    End Enum

    Protected Overrides Sub WndProc(ByRef m As Message)
        If Not myThemePaint.ThemeSupported Then MyBase.WndProc(m) : Return

        ' Captured before base processing and reused both for the press hit-test and for the arrow
        ' drawing after WM_PAINT.
        Dim dropdownBounds As Rectangle = Me.DropDownButtonBounds
        ' In DropDownList any left press counts as pressing the arrow. In DropDown only a press
        ' inside the arrow rectangle does, because the rest is the edit box. Simple style never
        ' enters Pressed here.
        If m.Msg = WindowsMessage.WM_LBUTTONDOWN Then
            If (Me.DropDownStyle = ComboBoxStyle.DropDownList) OrElse _
                ((Me.DropDownStyle = ComboBoxStyle.DropDown) AndAlso _
                (dropdownBounds.Contains(Me.PointToClient(MousePosition)))) Then
                myState = ControlState.Pressed
                Me.Invalidate(dropdownBounds)
            End If
        End If

        ' Native processing, painting included, runs first so the themed parts drawn afterwards
        ' land on top of it.
        MyBase.WndProc(m)

        If m.Msg = WindowsMessage.WM_PAINT Then
            ' The Graphics wraps the DC and is disposed before ReleaseDC returns the DC, so
            ' nothing still draws through a released DC.
            Dim hdc As IntPtr = GetWindowDC(Me.Handle)
            Dim g As Graphics = Graphics.FromHdc(hdc)
            Dim paintMyState As ControlState
            If Me.Enabled = True Then
                paintMyState = myState
            Else
                paintMyState = ControlState.Disabled
            End If
            ' The frame goes on first, then the arrow part is drawn over it in the same state
            ' inside dropdownBounds.
            DrawEditFrame(g, dropdownBounds)

            Dim comboboxstate As ThemeXP.UxThemeComboBoxStates
            Select Case paintMyState
                Case ControlState.Disabled
                    comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
                Case ControlState.Hot
                    comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
                Case ControlState.Normal
                    comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
                Case ControlState.Pressed
                    comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
            End Select

            myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, _
                1, comboboxstate, g, _
                dropdownBounds)

            g.Dispose()
            ReleaseDC(Me.Handle, hdc)
        End If
    End Sub

    ''' <summary>
    ''' Renders part 2 for the whole control into an off-screen bitmap, then copies it onto g only
    ''' through a clip made of four 2-pixel edge bands and a 19-pixel strip at the right, so the
    ''' native text area inside stays untouched. For a 120 by 21 control: bands at rows 0-1 and
    ''' 19-20 and columns 0-1 and 118-119, plus the strip at x 101-119, y 1-19.
    ''' </summary>
    Private Sub DrawEditFrame(ByVal g As Graphics, ByVal dropdownBounds As Rectangle)
        Dim bmpFrame As New Bitmap(Me.Width, Me.Height)

        Dim comboboxstate As ThemeXP.UxThemeComboBoxStates

        Dim gFrame As Graphics = Graphics.FromImage(bmpFrame)

        ' Repeats the state mapping from WndProc, with Disabled overriding myState whenever the
        ' control is not Enabled.
        Dim paintMyState As ControlState
        If Me.Enabled = True Then
            paintMyState = myState
        Else
            paintMyState = ControlState.Disabled
        End If

        Select Case paintMyState
            Case ControlState.Disabled
                comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_DISABLED
            Case ControlState.Hot
                comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_HOT
            Case ControlState.Normal
                comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_NORMAL
            Case ControlState.Pressed
                comboboxstate = ThemeXP.UxThemeComboBoxStates.CBXS_PRESSED
        End Select

        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.ComboBox, _
            2, comboboxstate, gFrame, _
            New Rectangle(0, 0, Me.Width, Me.Height))

        Dim bordersize As New Size(2, 2)

        Dim rgFrame As New Region(New Rectangle(0, 0, Me.Width, bordersize.Height))
        rgFrame.Union(New Rectangle(0, Me.Height - bordersize.Height, Me.Width, bordersize.Height))
        rgFrame.Union(New Rectangle(0, 0, bordersize.Width, Me.Height))
        rgFrame.Union(New Rectangle(Me.Width - bordersize.Width, 0, bordersize.Width, Me.Height))
        rgFrame.Union(New Rectangle(Me.Width - 19, 1, 19, Me.Height - 2))

        g.Clip = rgFrame

        g.DrawImage(bmpFrame, 0, 0, Me.Width, Me.Height)

        ' New Region() is infinite, so this lifts the frame clip and the arrow drawn next in
        ' WndProc is not limited by it.
        g.Clip = New Region()

        gFrame.Dispose()
        bmpFrame.Dispose()

    End Sub

    ''' <summary>
    ''' Arrow rectangle 17 pixels wide at the right edge, inset one pixel at the top, right and
    ''' bottom: a 120 by 21 control gives x 102-118, y 1-19.
    ''' </summary>
    Protected ReadOnly Property DropDownButtonBounds() As Rectangle
        Get
            Return New Rectangle(Me.Width - 18, 1, 17, Me.Height - 2)
        End Get
    End Property

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Same rule as the button: the parent background is drawn only for a Transparent BackColor
    ''' with themes supported.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        If (Not myThemePaint.ThemeSupported) OrElse _
            (Not Me.BackColor.Equals(Color.Transparent)) Then _
        MyBase.OnPaintBackground(pevent) : Return

        myThemePaint.DrawThemeParentBackground(Me.Handle, _
            pevent.Graphics, pevent.ClipRectangle)
    End Sub

    ''' <summary>
    ''' Hover on enter applies only to DropDownList, where the whole control acts as the button; it
    ''' replaces the current state, Pressed included.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)

        MyBase.OnMouseEnter(e)
        If Me.DropDownStyle = ComboBoxStyle.DropDownList Then
            myState = ControlState.Hot
            If myThemePaint.ThemeSupported Then Me.Invalidate(DropDownButtonBounds)
        End If

    End Sub

    ''' <summary>
    ''' In DropDown style hover is tracked over the arrow alone: entering it from Normal gives Hot,
    ''' and leaving it from Hot gives Normal. Pressed is left alone, and other styles are not
    ''' handled here.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

        MyBase.OnMouseMove(e)

        Dim bounds As Rectangle = DropDownButtonBounds

        If (Me.DropDownStyle = ComboBoxStyle.DropDown) Then
            If bounds.Contains(e.X, e.Y) Then
                If myState = ControlState.Normal Then
                    myState = ControlState.Hot
                    If myThemePaint.ThemeSupported Then Me.Invalidate(bounds)
                End If
            Else
                If myState = ControlState.Hot Then
                    myState = ControlState.Normal
                    If myThemePaint.ThemeSupported Then Me.Invalidate(bounds)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any mouse up ends a press, whatever the button or the position.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

        MyBase.OnMouseUp(e)
        myState = ControlState.Normal
        If myThemePaint.ThemeSupported Then Me.Invalidate(DropDownButtonBounds)

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)

        MyBase.OnMouseLeave(e)

        ' Leaving keeps Pressed, so a held press still shows until mouse up.
        If myState <> ControlState.Pressed Then
            myState = ControlState.Normal
            If myThemePaint.ThemeSupported Then Me.Invalidate(DropDownButtonBounds)
        End If

    End Sub

#End Region

#Region " Custom Properties "

    ''' <summary>
    ''' The getter is a constant False and the setter throws ApplicationException for every value,
    ''' False included; DefaultValue False stops the designer from serializing a write.
    ''' </summary>
    <Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
    Category("表示"), DefaultValue(GetType(Boolean), "False")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New ApplicationException( _
            "このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property

#End Region

#Region " Theming Code "

    ''' <summary>
    ''' Painter shared by WndProc, DrawEditFrame and OnPaintBackground; its ThemeChanged event
    ''' triggers a full invalidate.
    ''' </summary>
    Private WithEvents myThemePaint As New ThemeControlPaint


#End Region

End Class
