''' <summary>
''' Draws a Windows Forms toolbar with the current visual theme by answering the native custom-draw
''' notifications itself. WndProc lets the base control process each message first. When themes are
''' supported, it passes reflected NM_CUSTOMDRAW notifications to CustomDraw. CustomDraw asks for
''' per-item notifications at the prepaint stage and then paints each button's background, icon and
''' text through the shared ThemeControlPaint instance. When a button is painted this way, the
''' result CDRF_SKIPDEFAULT keeps the native control from drawing it again. Background painting and
''' the ThemeChanged event use the same painter, so a theme switch just invalidates the control for
''' a fresh pass.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(ThemeToolBar), "ThemeToolBar.bmp")> _
Public Class ThemeToolBar
	Inherits ToolBar

	' メンバー
	Protected WithEvents myThemePaint As ThemeControlPaint = New ThemeControlPaint

	Public Sub New()
		MyBase.New()
		' Flat is set once here; the shadowed Appearance property below discards assignments, so
		' this value stays in effect.
		MyBase.Appearance = ToolBarAppearance.Flat
	End Sub

	' API
#Region " Windows Constants "
	    ''' <summary>
	    ''' Only WM_NOTIFY is compared against in WndProc.
	    ''' </summary>
	    Protected Enum WindowsMessage
		    WM_USER = &H400
		    WM_NOTIFY = &H4E
	    End Enum
#End Region
#Region " Windows API Signatures "
	    Protected Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Object) As Integer
#End Region
#Region " Windows Structures "

	    ''' <summary>
	    ''' Field order left, top, right, bottom must match the native rectangle layout, because
	    ''' this structure is filled by marshaling as part of the notification structures.
	    ''' </summary>
	    Protected Structure RECT
		    Public left As Integer, top As Integer, right As Integer, bottom As Integer
	    End Structure

	Public Structure POINT
		Public x As Integer
		Public y As Integer
	End Structure
#End Region
#Region " Reflection Code "
	    ''' <summary>
	    ''' A notification that the parent reflects back to the control arrives as OCM__BASE plus
	    ''' the original message number, so OCM_NOTIFY is the reflected WM_NOTIFY that WndProc hands
	    ''' to CustomDraw.
	    ''' </summary>
	    Protected Enum ReflectedMessages As Integer
		    OCM__BASE = &H2000
		    OCM_NOTIFY = ReflectedMessages.OCM__BASE + &H4E
	    End Enum
#End Region
#Region " WM_NOTIFY Codes "
		''' <summary>
		''' Notification codes are negative numbers; NM_CUSTOMDRAW is the one compared against
		''' NMHDR.code in WndProc.
		''' </summary>
		Protected Enum NotificationMessages
			NM_FIRST = 0
			NM_NCHITTEST = 0 - 14
			NM_CUSTOMDRAW = 0 - 12
		End Enum
#End Region
#Region " NMHDR Structure "

	''' <summary>
	''' Header at the start of every notification; WndProc reads only code, and CustomDraw compares
	''' hwndFrom with this control's handle.
	''' </summary>
	Protected Structure NMHDR
		Public hwndFrom As IntPtr
		Public idFrom As IntPtr
		Public code As Int32
	End Structure
#End Region
#Region " NMCUSTOMDRAW Structure "
	''' <summary>
	''' Common custom-draw block: dwDrawStage selects the stage, hdc and rc give the device context
	''' and item bounds used for painting, and uItemState carries the CDIS_ bits.
	''' </summary>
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

	''' <summary>
	''' Marked as flags because uItemState combines several bits; CustomDraw both compares whole
	''' values and tests single bits.
	''' </summary>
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
    ''' <summary>
    ''' Toolbar custom-draw block read from the notification's lParam; only nmcd is used, but the
    ''' members must stay in this order so the embedded header and drawing fields sit at the offsets
    ''' the control writes.
    ''' </summary>
    Protected Structure NMTBCUSTOMDRAW
        Dim nmcd As NMCUSTOMDRAW
        Dim hbrMonoDither, hbrLines, hpenLines As IntPtr
        Dim clrText, clrMark, clrTextHighlight As Integer
        Dim clrBtnFace, clrBtnHighlight As Integer
        Dim clrHighlightHotTrack As Integer
        Dim rcText As RECT
        Dim nStringBkMode, nHLStringBkMode As Integer
    End Structure
    ''' <summary>
    ''' Handles one NM_CUSTOMDRAW notification and leaves the answer for the control in m.Result.
    ''' </summary>
    Protected Sub CustomDraw(ByRef m As Message)
        ' デフォルトの描画を行う
        m.Result = CType(CustomDrawReturnFlags.CDRF_DODEFAULT, IntPtr)

        ' GetLParam copies the structure from the notification pointer. The default result set
        ' just above means the early return, and every stage not handled below, fall back to
        ' native drawing.
        Dim nmcdTB As NMTBCUSTOMDRAW = CType(m.GetLParam(GetType(NMTBCUSTOMDRAW)), NMTBCUSTOMDRAW)

        ' イベントの発信元が自分か確認する
        If nmcdTB.nmcd.hdr.hwndFrom <> Handle Then
            ' A notification from another window keeps the default result, so the native control
            ' draws it.
            Return
        End If

        ' 描画開始イベント
        If nmcdTB.nmcd.dwDrawStage = CustomDrawDrawStateFlags.CDDS_PREPAINT Then
            ' Asking for item notifications makes the control send a CDDS_ITEMPREPAINT
            ' notification for each button, which the next branch paints.
            m.Result = CType(CustomDrawReturnFlags.CDRF_NOTIFYITEMDRAW, IntPtr)

        ElseIf nmcdTB.nmcd.dwDrawStage = CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT Then
            ' 描画せず、自分の描画をWindowsに伝えるフラグ
            Dim overRide As Boolean = False
            Dim g As Graphics = Nothing

            ' Any exception while painting is caught and ignored; because overRide is only set
            ' after the button is fully painted, a failure lets the native control draw the button
            ' instead.
            Try
                ' Get the Graphics object
                g = Graphics.FromHdc(nmcdTB.nmcd.hdc)
                ' Converts the native right and bottom edges into a width and height; for example,
                ' left 23 and right 46 give width 23.
                Dim rcItem As Rectangle = New Rectangle(New System.Drawing.Point(nmcdTB.nmcd.rc.left, nmcdTB.nmcd.rc.top), _
                    New Size(nmcdTB.nmcd.rc.right - nmcdTB.nmcd.rc.left, _
                    nmcdTB.nmcd.rc.bottom - nmcdTB.nmcd.rc.top))

                ' 表示されているアイテムを取り出す
                Dim btn As ToolBarButton = Nothing
                Dim btnArrow As ToolBarButton
                ' The notification does not name the ToolBarButton, so it is found by comparing
                ' each button's Rectangle with the item bounds; this must happen before the width
                ' is cut for the drop-down arrow.
                For Each btnArrow In Buttons
                    If btnArrow.Rectangle.Equals(rcItem) Then
                        btn = btnArrow
                        Exit For
                    End If
                Next
                ' If no button has exactly these bounds, overRide stays False and the item gets
                ' native drawing.
                If btn IsNot Nothing Then

                    ' DropDownかSplitDropDownか確認する
                    Dim blnDropDown As Boolean = False
                    ' Only the DropDownButton style gets a separate arrow area; every other style
                    ' is painted as a single TP_BUTTON part.
                    If btn.Style = ToolBarButtonStyle.DropDownButton Then
                        blnDropDown = True
                    End If

                    Dim rcDropDown As New Rectangle(0, 0, 0, 0)
                    ' DropDownの場合は13pxの幅を取った座標の指定に変更しておく
                    If blnDropDown = True Then
                        ' Reserves the rightmost 13 pixels for the arrow; for example, a 39-pixel
                        ' item at left 100 becomes a 26-pixel button part at 100 and a 13-pixel
                        ' arrow part at x 126, both at full height.
                        rcItem.Width -= 13
                        rcDropDown.Location = New System.Drawing.Point(rcItem.Left + rcItem.Width, rcItem.Top)
                        rcDropDown.Size = New Size(13, rcItem.Height)
                    End If

                    ' itemがどんな状態にあるか確認する
                    Dim itemState As CustomDrawItemState = CType(Convert.ToInt32(nmcdTB.nmcd.uItemState), CustomDrawItemState)

                    ' The cases compare the whole state value, not single bits. HOT alone (&H40)
                    ' is drawn hot, but HOT with FOCUS (&H50) matches none of the first three
                    ' cases and falls to Case Else, where only the SELECTED bit decides between
                    ' pressed and normal.
                    Select Case itemState
                        ' The state marks the whole drop-down as hot; the nested test reads the
                        ' live cursor position and mouse buttons, drawing the arrow pressed only
                        ' while the left button is held inside rcDropDown.
                        Case CustomDrawItemState.CDIS_HOT    ' MouseOver
                            'MouseOver
                            If blnDropDown Then
                                ' DropDownの場合
                                If (rcDropDown.Contains(PointToClient(System.Windows.Forms.Control.MousePosition)) _
                                    And MouseButtons = Windows.Forms.MouseButtons.Left) Then
                                    'マウスで押されている時
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_HOT, _
                                                                g, _
                                                                rcItem)
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                                ThemeXP.UxThemeToolBarStates.TS_PRESSED, _
                                                                g, _
                                                                rcDropDown)
                                Else
                                    'マウスがホーバーしてる時
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_HOT, _
                                                                g, _
                                                                rcItem)

                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                                ThemeXP.UxThemeToolBarStates.TS_HOT, _
                                                                g, _
                                                                rcDropDown)
                                End If
                            Else
                                'DropdDownでは無い場合
                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_BUTTON, _
                                                            ThemeXP.UxThemeToolBarStates.TS_HOT, _
                                                            g, _
                                                            rcItem)
                            End If

                        ' Checked and hot together use the hot-checked theme state for both the
                        ' button part and the arrow part.
                        Case (CustomDrawItemState.CDIS_CHECKED Or CustomDrawItemState.CDIS_HOT)    ' MouseOver & Checked
                            ' Checked
                            'ToolBarButtonStyleはcheckは無いっぽい？
                            If blnDropDown Then
                                ' DropDownの場合
                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                            ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, _
                                                            g, _
                                                            rcItem)

                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                            ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, _
                                                            g, _
                                                            rcDropDown)
                            Else
                                'DropdDownでは無い場合
                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_BUTTON, _
                                                            ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, _
                                                            g, _
                                                            rcItem)
                            End If

                        ' Checked without hot uses the plain checked state for both parts.
                        Case CustomDrawItemState.CDIS_CHECKED
                            'Checked
                            'ToolBarButtonStyleはcheckは無いっぽい？
                            If blnDropDown Then
                                ' DropDownの場合
                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                            ThemeXP.UxThemeToolBarStates.TS_CHECKED, _
                                                            g, _
                                                            rcItem)

                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                            ThemeXP.UxThemeToolBarStates.TS_CHECKED, _
                                                            g, _
                                                            rcDropDown)
                            Else
                                'DropdDownでは無い場合
                                myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                            ThemeXP.UxThemeToolBarParts.TP_BUTTON, _
                                                            ThemeXP.UxThemeToolBarStates.TS_CHECKED, _
                                                            g, _
                                                            rcItem)
                            End If

                        Case Else
                            ' Any state not matched above is drawn pressed when the SELECTED bit
                            ' is set and normal otherwise; this includes combinations such as
                            ' SELECTED with HOT.
                            If (CustomDrawItemState.CDIS_SELECTED And itemState) > 0 Then
                                ' Pressed
                                If blnDropDown Then
                                    ' DropDownの場合
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_PRESSED, _
                                                                g, _
                                                                rcItem)

                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                                ThemeXP.UxThemeToolBarStates.TS_PRESSED, _
                                                                g, _
                                                                rcDropDown)
                                Else
                                    ' DropdDownでは無い場合
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_BUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_PRESSED, _
                                                                g, _
                                                                rcItem)
                                End If
                            Else
                                'Normal
                                If blnDropDown Then
                                    ' DropDownの場合
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_NORMAL, _
                                                                g, _
                                                                rcItem)

                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, _
                                                                ThemeXP.UxThemeToolBarStates.TS_NORMAL, _
                                                                g, _
                                                                rcDropDown)
                                Else
                                    ' DropdDownでは無い場合
                                    myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                                ThemeXP.UxThemeToolBarParts.TP_BUTTON, _
                                                                ThemeXP.UxThemeToolBarStates.TS_NORMAL, _
                                                                g, _
                                                                rcItem)
                                End If
                            End If

                    End Select

                    ' アイコンの設定
                    Dim bmpImage As Bitmap = Nothing
                    ' Without an ImageList, rcIcon keeps size 0, so the text layout below starts
                    ' at the icon position with no room taken for an icon.
                    Dim rcIcon As New Rectangle(0, 0, 0, 0)
                    If ImageList IsNot Nothing Then
                        ' A negative or out-of-range index draws no icon, but rcIcon still gets
                        ' the list's image size, so the text keeps the same layout as buttons that
                        ' have icons.
                        If btn.ImageIndex >= 0 AndAlso _
                                ImageList.Images.Count > btn.ImageIndex Then
                            bmpImage = CType(ImageList.Images.Item(btn.ImageIndex), Bitmap)
                        End If

                        ' アイコンサイズを押し込む
                        rcIcon.Size = ImageList.ImageSize

                    End If

                    ' アイコンのエリアを決める
                    Select Case TextAlign
                        Case ToolBarTextAlign.Right    ' アイコンと文字　アイコンは左寄せ
                            ' The icon sits 5 pixels from the left and is centered vertically; a
                            ' 22-pixel-high item with a 16-pixel icon puts it at top + 3.
                            rcIcon.Location = New System.Drawing.Point(rcItem.Left + 5, CInt((rcItem.Height - rcIcon.Height) / 2 + rcItem.Top))
                        Case ToolBarTextAlign.Underneath   ' アイコンと文字　アイコンは中央
                            ' The icon is centered horizontally and placed 3 pixels below the top;
                            ' a 40-pixel-wide item with a 16-pixel icon puts it at left + 12.
                            rcIcon.Location = New System.Drawing.Point(CInt((rcItem.Width - rcIcon.Width) / 2 + rcItem.Left), rcItem.Top + 3) ' アイコンは一番上
                    End Select

                    ' The text rectangle below is derived from rcIcon, so this one-pixel shift for
                    ' pressed or checked items also moves the text.
                    If (((CustomDrawItemState.CDIS_SELECTED And itemState) > 0) _
                                OrElse ((CustomDrawItemState.CDIS_CHECKED And itemState) > 0)) Then
                        'Pressed or Checkのときはズレてみる
                        rcIcon.Offset(1, 1)
                    End If

                    ' アイコンの描画
                    If bmpImage IsNot Nothing Then
                        ' Disabled buttons get a grayed rendering through ControlPaint instead of
                        ' the plain image.
                        If btn.Enabled Then
                            g.DrawImage(bmpImage, rcIcon)
                        Else
                            ControlPaint.DrawImageDisabled(g, bmpImage, rcIcon.X, rcIcon.Y, Color.Transparent)
                        End If
                        ' ImageList は描くたびに新しい複製を返すので、ここで解放する
                        bmpImage.Dispose()
                    End If

                    ' 文字表示でしたら
                    If btn.Text <> "" Then
                        ' 文字エリアを引っ張ってくる
                        Dim rcText As New Rectangle(0, 0, 0, 0)
                        ' rcText and alignText are set only for the two TextAlign values, which
                        ' are all the values ToolBarTextAlign has.
                        Dim alignText As ContentAlignment
                        Select Case TextAlign
                            Case ToolBarTextAlign.Right    ' アイコンと文字　アイコンは左寄せ
                                ' Text starts right of the icon and takes the remaining width
                                ' minus 10 pixels, at the icon's height; a 60-pixel item with a
                                ' 16-pixel icon gets a 34-pixel-wide text area.
                                rcText.Location = rcIcon.Location
                                rcText.Offset(rcIcon.Width, 0)
                                rcText.Size = New Size(CInt(rcItem.Width - rcIcon.Width - 10), rcIcon.Height)
                                alignText = ContentAlignment.MiddleCenter
                            Case ToolBarTextAlign.Underneath   ' アイコンと文字　アイコンは中央
                                ' Text spans the full item width and starts under the icon, taking
                                ' the height left after the icon minus 5 pixels; a 40-pixel-high
                                ' item with a 16-pixel icon leaves 19.
                                rcText.Location = New System.Drawing.Point(rcItem.Left, rcIcon.Top)
                                rcText.Offset(0, rcIcon.Height)
                                If ((CustomDrawItemState.CDIS_SELECTED And itemState) > 0 _
                                ) OrElse ((CustomDrawItemState.CDIS_CHECKED And itemState) > 0) Then
                                    'Pressedの時はすこしずらす
                                    rcText.Offset(1, 0)
                                End If
                                rcText.Size = New Size(rcItem.Width, _
                                                        CInt(rcItem.Height - rcIcon.Height - 5))
                                alignText = ContentAlignment.BottomCenter
                        End Select

                        'StateによってTextのスタイルを決める
                        Dim itemStyle As ThemeXP.UxThemeToolBarStates = ThemeXP.UxThemeToolBarStates.TS_NORMAL
                        ' Later tests overwrite earlier ones, so the text state priority is
                        ' pressed (checked or selected), then disabled, then hot, then normal.
                        If (itemState And CustomDrawItemState.CDIS_HOT) > 0 Then
                            itemStyle = ThemeXP.UxThemeToolBarStates.TS_HOT
                        End If
                        If (itemState And CustomDrawItemState.CDIS_DISABLED) > 0 Then
                            itemStyle = ThemeXP.UxThemeToolBarStates.TS_DISABLED
                        End If
                        If ((itemState And CustomDrawItemState.CDIS_CHECKED) > 0) _
                            OrElse ((itemState And CustomDrawItemState.CDIS_SELECTED) > 0) Then
                            itemStyle = ThemeXP.UxThemeToolBarStates.TS_PRESSED
                        End If

                        ' Text is always drawn with the split-button part whatever the button
                        ' style; only the state changes.
                        myThemePaint.DrawThemeText(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                                    ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, _
                                                    itemStyle, _
                                                    g, _
                                                    rcText, _
                                                    btn.Text, _
                                                    Font, _
                                                    alignText)

                    End If

                    ' Set only after a complete paint, so the native control skips this button
                    ' only when it was fully drawn here.
                    overRide = True
                End If
            Catch exp As Exception
            Finally
                g.Dispose()
            End Try

            ' This block runs on every item notification and repaints each separator in the
            ' toolbar, whichever item the notification is for; a new Graphics is needed because
            ' the first one was disposed.
            Try
                g = Graphics.FromHdc(nmcdTB.nmcd.hdc)
                ' Separetorの描画
                Dim btn As ToolBarButton
                For Each btn In Buttons
                    If (btn.Style = ToolBarButtonStyle.Separator) Then
                        ' The parent background is painted first so the separator part lands on
                        ' the toolbar's themed backdrop instead of on the old pixels.
                        myThemePaint.DrawThemeParentBackground(Handle, g, btn.Rectangle)
                        myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, _
                                            ThemeXP.UxThemeToolBarParts.TP_SEPARATOR, _
                                            ThemeXP.UxThemeToolBarStates.TS_NORMAL, _
                                            g, _
                                            btn.Rectangle)
                    End If
                Next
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
	''' With themes active, the parent's themed background is drawn behind the control through its
	''' window handle; otherwise the standard background is painted.
	''' </summary>
	Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
		' コントロールが使われているRectangleを渡してDraw
		' Handleが重要らしい。
		If Not Me.myThemePaint.ThemeSupported Then
			MyBase.OnPaintBackground(pevent)
		Else
			myThemePaint.DrawThemeParentBackground(Me.Handle, pevent.Graphics, pevent.ClipRectangle)
		End If

	End Sub

#Region " プロパティ "
	''' <summary>
	''' The DefaultValue of Flat matches the constructor; the setter discards the value, so designer
	''' or code assignments leave the appearance Flat.
	''' </summary>
	<System.ComponentModel.DefaultValue(GetType(ToolBarAppearance), "Flat")> _
	Public Shadows Property Appearance() As ToolBarAppearance
		Get
			Return MyBase.Appearance
		End Get
		Set(ByVal Value As ToolBarAppearance)
		End Set
	End Property

	''' <summary>
	''' Base processing runs first for every message; for a reflected NM_CUSTOMDRAW, CustomDraw then
	''' replaces the result the base left in m.Result. Without theme support nothing is overridden
	''' and the control draws natively.
	''' </summary>
	Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
		MyBase.WndProc(m)
		If Not myThemePaint.ThemeSupported Then Return

		Dim nmh As NMHDR
		Dim nmhCD As NMHDR
		Select Case m.Msg
			' A plain WM_NOTIFY is read but not acted on; only the reflected form reaches
			' CustomDraw.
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

#End Region
End Class
