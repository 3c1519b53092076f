' Draws a track bar's channel and thumb with the visual-style theme, adding hot, pressed and
' focused looks for the thumb while theming is active. WndProc records left-button presses, lets
' the base control run, and then passes reflected custom-draw notifications to CustomDraw.
' CustomDraw themes the channel and thumb and caches the thumb's rectangle and the state it last
' drew. The mouse move and leave handlers reuse that cached rectangle to redraw the thumb directly
' when its state changes. getThumbPartsStyle picks the thumb shape from orientation and tick
' style. Classic-mode custom drawing is refused by the ClassicOverrides property.
Namespace ThemeControl
<ToolboxBitmap(GetType(ThemeTrackBar), "ThemeTrackBar.bmp")> _
Public Class ThemeTrackBar
    Inherits TrackBar
    Implements IThemeControl


#Region " Enums & Structures etc... "
    ''' <summary>
    ''' Item-state bits from the notification; CustomDraw derives the thumb state from the mouse,
    ''' focus and Enabled instead of reading these.
    ''' </summary>
    <Flags()> _
    Protected Enum CustomDrawItemState As Integer
        CDIS_SELECTED = &H1
        CDIS_GRAYED = &H2
        CDIS_DISABLED = &H4
        CDIS_CHECKED = &H8
        CDIS_FOCUS = &H10
        CDIS_DEFAULT = &H20
        CDIS_HOT = &H40
        CDIS_MARKED = &H80
        CDIS_INDETERMINATE = &H100
    End Enum

    Protected Enum CustomDrawReturnFlags As Integer
        CDRF_DODEFAULT = &H0
        CDRF_NEWFONT = &H2
        CDRF_SKIPDEFAULT = &H4
        CDRF_NOTIFYPOSTPAINT = &H10
        CDRF_NOTIFYITEMDRAW = &H20
        CDRF_NOTIFYSUBITEMDRAW = &H20
        CDRF_NOTIFYPOSTERASE = &H40
    End Enum

    ''' <summary>
    ''' Item stages are CDDS_ITEM Or the base stage; for example, &amp;H10000 Or &amp;H1 =
    ''' &amp;H10001 for CDDS_ITEMPREPAINT.
    ''' </summary>
    Protected Enum CustomDrawDrawStateFlags As Integer
        CDDS_PREPAINT = &H1
        CDDS_POSTPAINT = &H2
        CDDS_PREERASE = &H3
        CDDS_POSTERASE = &H4
        CDDS_ITEM = &H10000
        CDDS_ITEMPREPAINT = &H10001
        CDDS_ITEMPOSTPAINT = &H10002
        CDDS_ITEMPREERASE = &H10003
        CDDS_ITEMPOSTERASE = &H10004
        CDDS_SUBITEM = &H20000
    End Enum

    Protected Enum NotificationMessages As Integer
        NM_FIRST = 0
        NM_CUSTOMDRAW = NM_FIRST - 12
        NM_NCHITTEST = NM_FIRST - 14
    End Enum

    Protected Enum ReflectedMessages As Integer
        OCM__BASE = &H2000
        ''' <summary>
        ''' Reflected WM_NOTIFY: &amp;H2000 + &amp;H4E = &amp;H204E, the form in which WinForms
        ''' returns the control's own notifications to it.
        ''' </summary>
        OCM_NOTIFY = OCM__BASE + &H4E
    End Enum

    Protected Enum WindowsMessage As Integer
        WM_USER = &H400
        WM_NOTIFY = &H4E
        WM_LBUTTONDOWN = &H201
        WM_LBUTTONUP = &H202
    End Enum

    ''' <summary>
    ''' Values found in dwItemSpec during item pre-paint, naming which piece of the track bar is
    ''' about to be drawn.
    ''' </summary>
    Protected Enum TrackBarCustomDraw As Integer
        TBCD_TICS = 1
        TBCD_THUMB = 2
        TBCD_CHANNEL = 3
    End Enum

    <System.Runtime.InteropServices.StructLayout( _
      System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Protected Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Structure POINT
        Public x As Integer
        Public y As Integer
    End Structure

    <System.Runtime.InteropServices.StructLayoutAttribute( _
      System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Protected Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As IntPtr
        Public code As Integer
    End Structure

    ''' <summary>
    ''' Must match the native field order because it is marshalled from the lParam pointer; hdr
    ''' comes first so WndProc can read just the header.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayoutAttribute( _
      System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Protected Structure NMCUSTOMDRAW
        Public hdr As NMHDR
        Public dwDrawStage As Integer
        Public hdc As IntPtr
        Public rc As RECT
        Public dwItemSpec As IntPtr
        Public uItemState As UInt32
        Public lItemParam As IntPtr
    End Structure


#End Region


#Region " Declarations... "
    Protected WithEvents myThemePaint As New ThemeControlPaint
    ''' <summary>
    ''' Set once the thumb has been custom-drawn; until then the mouse handlers have no rectangle to
    ''' test or redraw.
    ''' </summary>
    Protected blnThumb As Boolean = False
    ''' <summary>
    ''' Thumb bounds from the latest paint, in client coordinates, used for hit-testing and for
    ''' redraws outside a paint cycle.
    ''' </summary>
    Protected rectThumb As Rectangle
    ''' <summary>
    ''' True from a left-button press inside the thumb until the button is released.
    ''' </summary>
    Protected blnThumbPressed As Boolean = False
    Protected blnMouseUp As Boolean = False
    ''' <summary>
    ''' State most recently painted, so the mouse handlers redraw only when it changes; it holds -1
    ''' before the first paint.
    ''' </summary>
    Protected stateLast As ThemeXP.UxThemeTHUMBStates = -1
#End Region


    <System.Runtime.InteropServices.DllImport("user32.dll", _
     CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Protected Shared Function SendMessage(ByVal hWnd As IntPtr, _
     ByVal wMsg As Integer, ByVal wParam As Integer, _
     ByVal lParam As Object) As Integer
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Without theming, messages go straight to the base. Button state is recorded before the
        ' base call so the custom-draw step that runs afterwards sees the updated flag.
        If Not myThemePaint.ThemeSupported Then
            MyBase.WndProc(m)
        Else
            If m.Msg = WindowsMessage.WM_LBUTTONUP Then
                blnThumbPressed = False
                blnMouseUp = True
            ElseIf m.Msg = WindowsMessage.WM_LBUTTONDOWN Then
                If blnThumb Then
                    ' Uses the current cursor position rather than the message coordinates, and
                    ' only once a thumb rectangle exists.
                    blnThumbPressed = rectThumb.Contains( _
                     PointToClient(Cursor.Position))
                End If
            End If

            MyBase.WndProc(m)

            Select Case m.Msg
                Case WindowsMessage.WM_NOTIFY
                    Dim hdr As NMHDR = CType(m.GetLParam(GetType( _
                     NMHDR)), NMHDR)
                    Select Case hdr.code
                        Case NotificationMessages.NM_CUSTOMDRAW
                    End Select
                ' Only reflected notifications from the control itself are drawn.
                Case ReflectedMessages.OCM_NOTIFY
                    Dim hdr As NMHDR = CType(m.GetLParam(GetType( _
                     NMHDR)), NMHDR)
                    Select Case hdr.code
                        Case NotificationMessages.NM_CUSTOMDRAW
                            CustomDraw(m)
                    End Select
            End Select
        End If
    End Sub

    Protected Sub CustomDraw(ByRef m As Message)
        ' Zero means default drawing for unhandled stages and parts, including tick marks, which
        ' the empty TBCD_TICS branch leaves to the control.
        m.Result = IntPtr.Zero
        Dim nmcd As NMCUSTOMDRAW = CType(m.GetLParam(GetType( _
         NMCUSTOMDRAW)), NMCUSTOMDRAW)

        If Not nmcd.hdr.hwndFrom = Me.Handle Then Exit Sub

        Select Case nmcd.dwDrawStage
            Case CustomDrawDrawStateFlags.CDDS_PREPAINT
                ' Requests per-part notifications for the channel, thumb and ticks.
                m.Result = CustomDrawReturnFlags.CDRF_NOTIFYITEMDRAW
            Case CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT
                Dim customDrawn As Boolean = False
                Dim g As Graphics = Nothing
                Try
                    g = Graphics.FromHdc(CType( _
                     nmcd.hdc, IntPtr))

                    Dim r As New Rectangle( _
                     New System.Drawing.Point(nmcd.rc.left, nmcd.rc.top), _
                     New Size(nmcd.rc.right - nmcd.rc.left, _
                     nmcd.rc.bottom - nmcd.rc.top))

                    ' The channel uses the horizontal or vertical track part depending on
                    ' Orientation, drawn with state value 1.
                    If CType(nmcd.dwItemSpec.ToInt32(), TrackBarCustomDraw) = _
                     TrackBarCustomDraw.TBCD_CHANNEL Then
                        Dim part As ThemeXP.UxThemeTRACKBARParts = _
                         ThemeXP.UxThemeTRACKBARParts.TKP_TRACK

                        If Not Me.Orientation = orientation.Horizontal Then
                            part = ThemeXP.UxThemeTRACKBARParts.TKP_TRACKVERT
                        End If

                        myThemePaint.DrawThemeParts(ThemeControlPaint. _
                         ThemePartsClass.TrackBar, _
                         part, 1, g, r)

                        customDrawn = True
                    ElseIf CType(nmcd.dwItemSpec.ToInt32(), TrackBarCustomDraw) = _
                     TrackBarCustomDraw.TBCD_THUMB Then
                        Dim part As ThemeXP.UxThemeTRACKBARParts = _
                         getThumbPartsStyle()
                        Dim state As ThemeXP.UxThemeTHUMBStates = _
                         ThemeXP.UxThemeTHUMBStates.TUS_NORMAL

                        blnThumb = True
                        rectThumb = r

                        ' Priority: disabled, then pressed, then hot when the cursor is over the
                        ' thumb, then focused, else normal.
                        If Not Me.Enabled Then
                            state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
                        Else
                            If blnThumbPressed Then
                                state = ThemeXP.UxThemeTHUMBStates. _
                                 TUS_PRESSED
                            Else
                                If rectThumb.Contains( _
                                 PointToClient(Cursor.Position)) Then
                                    state = ThemeXP.UxThemeTHUMBStates. _
                                     TUS_HOT
                                Else
                                    If Me.Focused Then
                                        state = ThemeXP.UxThemeTHUMBStates. _
                                         TUS_FOCUSED
                                    End If
                                End If
                            End If
                        End If

                        myThemePaint.DrawThemeParts(ThemeControlPaint. _
                         ThemePartsClass.TrackBar, _
                         getThumbPartsStyle(), state, g, r)

                        ' Recorded so OnMouseMove and OnMouseLeave skip redraws when nothing has
                        ' changed.
                        stateLast = state

                        customDrawn = True
                    ElseIf CType(nmcd.dwItemSpec.ToInt32(), TrackBarCustomDraw) = _
                     TrackBarCustomDraw.TBCD_TICS Then

                    End If
                Catch ex As Exception

                Finally
                    g.Dispose()
                End Try

                ' The base drawing is skipped only for parts painted here.
                If customDrawn Then _
                 m.Result = CustomDrawReturnFlags.CDRF_SKIPDEFAULT
        End Select

    End Sub

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) _
     Handles myThemePaint.ThemeChanged
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp( _
     ByVal e As System.Windows.Forms.MouseEventArgs)

        blnMouseUp = False

        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove( _
     ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Recomputes the thumb state from the cursor and paints it at once with a temporary
        ' Graphics, without waiting for a full repaint; nothing happens before the first thumb
        ' paint.
        If blnThumb Then
            Dim state As ThemeXP.UxThemeTHUMBStates = _
             ThemeXP.UxThemeTHUMBStates.TUS_NORMAL

            If Not Me.Enabled Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            Else
                If rectThumb.Contains(PointToClient(Cursor.Position)) Then
                    state = ThemeXP.UxThemeTHUMBStates.TUS_HOT
                Else
                    If Me.Focused Then state = ThemeXP. _
                     UxThemeTHUMBStates.TUS_FOCUSED
                End If
            End If

            ' Drawing is skipped when theming is off, but stateLast is still updated.
            If Not stateLast = state Then
                If myThemePaint.ThemeSupported Then
                    Dim g As Graphics = Me.CreateGraphics()
                    myThemePaint.DrawThemeParts(ThemeControlPaint. _
                     ThemePartsClass.TrackBar, _
                     getThumbPartsStyle(), state, g, rectThumb)
                    g.Dispose()
                End If

                stateLast = state
            End If
        End If

        MyBase.OnMouseMove(e)
    End Sub

    Protected Function getThumbPartsStyle() As ThemeXP. _
     UxThemeTRACKBARParts

        ' Thumb shape follows tick placement. None or Both give the plain thumb. BottomRight
        ' points down when horizontal or right when vertical. TopLeft points up or left. All four
        ' TickStyle values are covered.
        If Orientation = Orientation.Horizontal Then
            Select Case TickStyle
                Case TickStyle.None, TickStyle.Both
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMB
                Case TickStyle.BottomRight
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBBOTTOM
                Case TickStyle.TopLeft
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBTOP
            End Select
        Else
            Select Case TickStyle
                Case TickStyle.None, TickStyle.Both
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBVERT
                Case TickStyle.BottomRight
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBRIGHT
                Case TickStyle.TopLeft
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBLEFT
            End Select
        End If
    End Function

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' With the pointer gone, the hot state is dropped: disabled, focused or normal is painted
        ' at the cached rectangle if it differs from the last state.
        If blnThumb Then
            Dim state As ThemeXP.UxThemeTHUMBStates = _
             ThemeXP.UxThemeTHUMBStates.TUS_NORMAL

            If Not Me.Enabled Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            Else
                If Me.Focused Then state = ThemeXP.UxThemeTHUMBStates. _
                 TUS_FOCUSED
            End If

            If Not stateLast = state Then
                If myThemePaint.ThemeSupported Then
                    Dim g As Graphics = Me.CreateGraphics()
                    myThemePaint.DrawThemeParts(ThemeControlPaint. _
                     ThemePartsClass.TrackBar, _
                     getThumbPartsStyle(), state, g, rectThumb)
                    g.Dispose()
                End If

                stateLast = state
            End If
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' The getter always reports False, and any assignment, including False, throws
    ''' ApplicationException; because False is the declared default, the designer does not write the
    ''' value.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False"), _
     System.ComponentModel.Category("表示"), _
     System.ComponentModel.Description("テーマ表示が無効な時も、" & _
     "クラシック表示を独自の描画で行うか？を設定します。値の取得" & _
     "も可能です。")> Public Property ClassicOverrides() As Boolean _
     Implements IThemeControl.ClassicOverrides
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New ApplicationException( _
             "このコントロールは、" & _
             "クラシック表示の独自描画" & _
             "をサポートしません。")
        End Set
    End Property


End Class
End Namespace
