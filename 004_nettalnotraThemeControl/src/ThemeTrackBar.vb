''' <summary>
''' Paints a trackbar's channel and thumb with the current visual theme by answering reflected
''' NM_CUSTOMDRAW notifications. It also keeps the thumb's hot, pressed and focused look current
''' between repaints. WndProc records left-button presses on the thumb before base processing, then
''' routes custom-draw notifications to CustomDraw. CustomDraw paints the track and the thumb, and
''' stores the thumb's bounds and state in rectThumb and stateLast. The mouse-move and mouse-leave
''' overrides use those fields to redraw only the thumb, and only when its computed state changes.
''' Theme changes invalidate the whole control.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(ThemeTrackBar), "ThemeTrackBar.bmp")> _
Public Class ThemeTrackBar
    Inherits TrackBar
    Implements IThemeControl

    ' メンバー
    Protected WithEvents myThemePaint As ThemeControlPaint = New ThemeControlPaint
    ''' <summary>
    ''' Becomes True once the thumb has been custom-drawn; until then rectThumb holds no bounds, and
    ''' the mouse handlers and WndProc ignore the thumb.
    ''' </summary>
    Protected blnThumb As Boolean = False
    ''' <summary>
    ''' Thumb bounds from the latest custom-draw pass, in client coordinates, used for hit tests and
    ''' direct thumb repaints.
    ''' </summary>
    Protected rectThumb As Rectangle
    ''' <summary>
    ''' True from a left-button press inside rectThumb until the next left-button release; while it
    ''' is True, CustomDraw draws the thumb pressed.
    ''' </summary>
    Protected blnThumbPressed As Boolean = False
    Protected blnMouseUp As Boolean = False
    ''' <summary>
    ''' Last thumb state drawn; the mouse handlers repaint only when a newly computed state differs
    ''' from it.
    ''' </summary>
    Protected stateLast As ThemeXP.UxThemeTHUMBStates = CType(-1, ThemeXP.UxThemeTHUMBStates)

    ' API
#Region " Windows Constants "
	    Protected Enum WindowsMessage
		    WM_USER = &H400
		    WM_LBUTTONDOWN = &H201
		    WM_LBUTTONUP = &H202
		    WM_NOTIFY = &H4E
	    End Enum
#End Region
#Region " Windows API Signatures "
	    Protected Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Object) As Integer
#End Region
#Region " Windows Structures "

		Public Structure POINT
			Public x As Integer
			Public y As Integer
		End Structure

		Protected Structure RECT
			Public left As Integer, top As Integer, right As Integer, bottom As Integer
		End Structure
#End Region
#Region " Reflection Code "
	    Protected Enum ReflectedMessages As Integer
		    OCM__BASE = &H2000
		    OCM_NOTIFY = ReflectedMessages.OCM__BASE + &H4E
	    End Enum
#End Region
#Region " WM_NOTIFY Codes "
		Protected Enum NotificationMessages
			NM_FIRST = 0
			NM_NCHITTEST = 0 - 14
			NM_CUSTOMDRAW = 0 - 12
		End Enum

		''' <summary>
		''' Values found in dwItemSpec that tell which trackbar part an item custom-draw
		''' notification is for.
		''' </summary>
		Protected Enum TrackBarCustomDraw
			TBCD_TICS = 1
			TBCD_THUMB = 2
			TBCD_CHANNEL = 3
		End Enum
#End Region
#Region " NMHDR Structure "
		Protected Structure NMHDR
			Dim hwndFrom As IntPtr
			Dim idFrom As IntPtr
			Dim code As Int32
		End Structure
#End Region
#Region " NMCUSTOMDRAW Structure "
		Protected Structure NMCUSTOMDRAW
			Public hdr As NMHDR
			Public dwDrawStage As Int32
			Public hdc As IntPtr
			Public rc As RECT
			Public dwItemSpec As IntPtr
			Public uItemState As UInt32
			Public lItemParam As IntPtr
		End Structure
#End Region
#Region " Custom Draw Flags "

		' Custom Draw Return Flags
		' If not listed, use CDRF_DODEFAULT
		Protected Enum CustomDrawReturnFlags
			CDRF_DODEFAULT = &H0
			CDRF_NEWFONT = &H2
			CDRF_SKIPDEFAULT = &H4
			CDRF_NOTIFYPOSTPAINT = &H10
			CDRF_NOTIFYITEMDRAW = &H20
			CDRF_NOTIFYPOSTERASE = &H40

			' Drawstage flags
			' Windows XP Or higher:
			CDRF_NOTIFYSUBITEMDRAW = &H20  ' Same value as CDRF_NOTIFYITEMDRAW
		End Enum

		' Drawstage flags
		Protected Enum CustomDrawDrawStateFlags
			CDDS_PREPAINT = &H1
			CDDS_POSTPAINT = &H2
			CDDS_PREERASE = &H3
			CDDS_POSTERASE = &H4
			' the &H10000 bit means the Class specific are valid
			CDDS_ITEM = &H10000
			CDDS_ITEMPREPAINT = (CDDS_ITEM Or CDDS_PREPAINT)
			CDDS_ITEMPOSTPAINT = (CDDS_ITEM Or CDDS_POSTPAINT)
			CDDS_ITEMPREERASE = (CDDS_ITEM Or CDDS_PREERASE)
			CDDS_ITEMPOSTERASE = (CDDS_ITEM Or CDDS_POSTERASE)
			' Windows XP Or higher:
			CDDS_SUBITEM = &H20000
		End Enum

		<Flags()> _
		Protected Enum CustomDrawItemState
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
#End Region
    ' Custom Draw。UxTheme View
    Protected Sub CustomDraw(ByRef m As Message)
        ' デフォルトの描画を行う
        m.Result = CType(CustomDrawReturnFlags.CDRF_DODEFAULT, IntPtr)

        ' The default result set above means a foreign sender, another draw stage or a tics item
        ' all keep native drawing.
        Dim nmcdTB As NMCUSTOMDRAW = CType(m.GetLParam(GetType(NMCUSTOMDRAW)), NMCUSTOMDRAW)

        ' イベントの発信元が自分か確認する
        If nmcdTB.hdr.hwndFrom <> Handle Then
            Return
        End If

        ' 描画開始イベント
        If nmcdTB.dwDrawStage = CustomDrawDrawStateFlags.CDDS_PREPAINT Then
            m.Result = CType(CustomDrawReturnFlags.CDRF_NOTIFYITEMDRAW, IntPtr)

        ElseIf nmcdTB.dwDrawStage = CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT Then
            ' 描画せず、自分の描画をWindowsに伝えるフラグ
            Dim overRide As Boolean = False
            Dim g As Graphics = Nothing

            Try
                ' Get the Graphics object
                g = Graphics.FromHdc(nmcdTB.hdc)
                Dim rcItem As Rectangle = New Rectangle(New System.Drawing.Point(nmcdTB.rc.left, nmcdTB.rc.top), New Size(nmcdTB.rc.right - nmcdTB.rc.left, nmcdTB.rc.bottom - nmcdTB.rc.top))
                Dim part As ThemeXP.UxThemeTRACKBARParts
                Dim state As ThemeXP.UxThemeTHUMBStates
                ' The channel uses the horizontal or vertical track part depending on Orientation,
                ' with the state argument passed as the literal 1.
                If (nmcdTB.dwItemSpec.Equals(New IntPtr(CType(TrackBarCustomDraw.TBCD_CHANNEL, Integer)))) Then
                    part = ThemeXP.UxThemeTRACKBARParts.TKP_TRACK
                    ' トラックバーが垂直の場合は異なるパートを使用する
                    If (Me.Orientation <> Windows.Forms.Orientation.Horizontal) Then part = ThemeXP.UxThemeTRACKBARParts.TKP_TRACKVERT
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, part, 1, g, rcItem)

                    overRide = True
                ElseIf (nmcdTB.dwItemSpec.Equals(New IntPtr(CType(TrackBarCustomDraw.TBCD_THUMB, Integer)))) Then
                    part = getThumbPartsStyle()

                    ' State priority is disabled, then pressed, then cursor over the thumb, then
                    ' focused, otherwise normal.
                    state = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
                    ' 時々、Mouseオーバーイベントを見逃すので独自で処理する
                    blnThumb = True
                    ' The bounds and the resulting state are saved because the mouse handlers
                    ' repaint the thumb outside a custom-draw pass.
                    rectThumb = rcItem
                    If (Not Me.Enabled) Then
                        state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
                    ElseIf (blnThumbPressed) Then
                        state = ThemeXP.UxThemeTHUMBStates.TUS_PRESSED
                    ElseIf (rectThumb.Contains(PointToClient(Cursor.Position))) Then
                        state = ThemeXP.UxThemeTHUMBStates.TUS_HOT
                    ElseIf (Me.Focused) Then
                        state = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
                    End If
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, getThumbPartsStyle, state, g, rcItem)
                    stateLast = state

                    overRide = True
                ElseIf (nmcdTB.dwItemSpec.Equals(New IntPtr(CType(TrackBarCustomDraw.TBCD_TICS, Integer)))) Then
                End If
            Catch exp As Exception
            Finally
                g.Dispose()
            End Try

            If overRide Then
                m.Result = CType(CustomDrawReturnFlags.CDRF_SKIPDEFAULT, IntPtr)
            End If
        End If
    End Sub

    ' メソッド
    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) Handles myThemePaint.ThemeChanged
        'テーマの変更を受け取ったら、描画を行わせる
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Clears the flag that WndProc set on WM_LBUTTONUP, before the MouseUp event is raised.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        blnMouseUp = False
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Recomputes the thumb state on every move, without a pressed case, and draws just the thumb
    ''' on a temporary Graphics when the state differs from stateLast; for example, moving onto an
    ''' enabled thumb turns NORMAL or FOCUSED into HOT.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If blnThumb Then
            Dim state As ThemeXP.UxThemeTHUMBStates = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
            If Not Me.Enabled Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            ElseIf (rectThumb.Contains(PointToClient(Cursor.Position))) Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_HOT
            ElseIf (Me.Focused) Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
            End If

            If stateLast <> state Then
                If myThemePaint.ThemeSupported Then
                    Dim g As Graphics = Me.CreateGraphics
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, getThumbPartsStyle, state, g, rectThumb)
                    g.Dispose()
                End If
                stateLast = state
            End If
        End If

        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Each orientation maps all four TickStyle values: BottomRight and TopLeft pick the
    ''' side-specific parts named after them, while Both and None pick the plain thumb part.
    ''' </summary>
    Protected Function getThumbPartsStyle() As ThemeXP.UxThemeTRACKBARParts
        ' ThumbのPartsタイプを設定する
        If Orientation = Windows.Forms.Orientation.Horizontal Then
            Select Case TickStyle
                Case Windows.Forms.TickStyle.Both, Windows.Forms.TickStyle.None
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMB
                Case Windows.Forms.TickStyle.BottomRight
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBBOTTOM
                Case Windows.Forms.TickStyle.TopLeft
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBTOP
            End Select
        Else
            Select Case TickStyle
                Case Windows.Forms.TickStyle.Both, Windows.Forms.TickStyle.None
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBVERT
                Case Windows.Forms.TickStyle.BottomRight
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBRIGHT
                Case Windows.Forms.TickStyle.TopLeft
                    Return ThemeXP.UxThemeTRACKBARParts.TKP_THUMBLEFT
            End Select
        End If
    End Function

    ''' <summary>
    ''' After the cursor leaves, only disabled, focused or normal are possible, and the thumb is
    ''' redrawn only if that state differs from stateLast.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        If blnThumb Then
            ' マウスカーソルが外れた時の処理
            Dim state As ThemeXP.UxThemeTHUMBStates = ThemeXP.UxThemeTHUMBStates.TUS_NORMAL
            If Not Me.Enabled Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_DISABLED
            ElseIf (Me.Focused) Then
                state = ThemeXP.UxThemeTHUMBStates.TUS_FOCUSED
            End If

            If stateLast <> state Then
                If myThemePaint.ThemeSupported Then
                    Dim g As Graphics = Me.CreateGraphics
                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.TrackBar, getThumbPartsStyle, state, g, rectThumb)
                    g.Dispose()
                End If
                stateLast = state
            End If
        End If

        MyBase.OnMouseLeave(e)
    End Sub

    ' プロパティ
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Without theme support, messages go straight to the base control, so there is no press
        ' tracking or custom drawing.
        If Not myThemePaint.ThemeSupported Then
            MyBase.WndProc(m)
            Return
        End If

        ' Press tracking is updated before the base handler runs, so thumb drawing from that point
        ' on sees the current pressed state; a press counts only when the cursor is inside the
        ' last drawn thumb.
        If m.Msg = WindowsMessage.WM_LBUTTONUP Then
            blnThumbPressed = False
            blnMouseUp = True
        ElseIf m.Msg = WindowsMessage.WM_LBUTTONDOWN AndAlso blnThumb Then
            blnThumbPressed = rectThumb.Contains(PointToClient(Cursor.Position))
        End If

        MyBase.WndProc(m)

        Dim nmh As NMHDR
        Dim nmhCD As NMHDR

        ' Only the reflected notification reaches CustomDraw, which then replaces the result the
        ' base handling left in m.Result.
        Select Case m.Msg
            Case CInt(WindowsMessage.WM_NOTIFY)
                nmh = CType(m.GetLParam(GetType(NMHDR)), NMHDR)
                Select Case nmh.code
                    Case NotificationMessages.NM_CUSTOMDRAW
                End Select
            Case CInt(ReflectedMessages.OCM_NOTIFY)
                nmhCD = CType(m.GetLParam(GetType(NMHDR)), NMHDR)
                Select Case nmhCD.code
                    Case NotificationMessages.NM_CUSTOMDRAW
                        CustomDraw(m)
                End Select
        End Select
    End Sub
	''' <summary>
	''' The getter always returns False and the setter throws ApplicationException for any value,
	''' because this control has no custom classic drawing.
	''' </summary>
	<System.ComponentModel.DefaultValue(GetType(Boolean), "False"), _
System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
System.ComponentModel.Category("表示")> _
	Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
		Get
			Return False
		End Get
		Set(ByVal Value As Boolean)
			Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
		End Set
	End Property
End Class
