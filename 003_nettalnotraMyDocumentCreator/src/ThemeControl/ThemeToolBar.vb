' Paints toolbar buttons and separators with the visual-style theme instead of the stock toolbar
' drawing, but only while the platform theme is active. WndProc lets the base toolbar process each
' message first. It then hands reflected custom-draw notifications to CustomDraw. CustomDraw reads
' the native NMTBCUSTOMDRAW block from lParam and asks for per-item notifications at the pre-paint
' stage. For each item it finds the matching button by rectangle, draws its background, image and
' caption through the shared ThemeControlPaint instance, and then redraws every separator. A theme
' change from that instance invalidates the control, and background painting copies the parent's
' themed background.
Imports System.Runtime.InteropServices

Namespace ThemeControl
<ToolboxBitmap(GetType(ThemeToolBar), "ThemeToolBar.bmp")> _
Public Class ThemeToolBar
    Inherits Windows.Forms.ToolBar


#Region " Enums & Structures etc... "
    ''' <summary>
    ''' Values returned in m.Result to tell the native toolbar how to continue a custom-draw cycle;
    ''' CustomDraw only ever returns NOTIFYITEMDRAW, SKIPDEFAULT or zero.
    ''' </summary>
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
    ''' Stage codes found in dwDrawStage; item stages are the control-wide stage Or'ed with
    ''' CDDS_ITEM, so CDDS_ITEMPREPAINT is 65536 Or 1 = 65537.
    ''' </summary>
    Protected Enum CustomDrawDrawStateFlags As Integer
        CDDS_PREPAINT = 1
        CDDS_POSTPAINT = 2
        CDDS_PREERASE = 3
        CDDS_POSTERASE = 4
        CDDS_ITEM = 65536
        CDDS_ITEMPREPAINT = CDDS_ITEM Or CDDS_PREPAINT
        CDDS_ITEMPOSTPAINT = CDDS_ITEM Or CDDS_POSTPAINT
        CDDS_ITEMPREERASE = CDDS_ITEM Or CDDS_PREERASE
        CDDS_ITEMPOSTERASE = CDDS_ITEM Or CDDS_POSTERASE
        CDDS_SUBITEM = 131072
    End Enum

    ''' <summary>
    ''' Bit flags in uItemState; several can be set at once, such as CDIS_CHECKED Or CDIS_HOT =
    ''' &amp;H48, which CustomDraw treats as a case of its own.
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

    ''' <summary>
    ''' Notification codes are offsets below NM_FIRST, so NM_CUSTOMDRAW is 0 - 12 = -12 and is
    ''' compared against NMHDR.code.
    ''' </summary>
    Protected Enum NotificationMessages As Integer
        NM_FIRST = 0
        NM_CUSTOMDRAW = NM_FIRST - 12
        NM_NCHITTEST = NM_FIRST - 14
    End Enum

    Protected Enum ReflectedMessages As Integer
        OCM__BASE = &H2000
        ''' <summary>
        ''' WinForms sends a child's WM_NOTIFY back to the child as OCM_NOTIFY, &amp;H2000 +
        ''' &amp;H4E = &amp;H204E; this is the message CustomDraw acts on.
        ''' </summary>
        OCM_NOTIFY = OCM__BASE + &H4E
    End Enum

    Protected Enum WindowsMessage As Integer
        WM_USER = &H400
        WM_NOTIFY = &H4E
    End Enum

    <StructLayout(LayoutKind.Sequential)> _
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

    ''' <summary>
    ''' Leading header shared by all notification blocks, so WndProc can read the code from lParam
    ''' before choosing the full structure type.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Protected Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As IntPtr
        Public code As Integer
    End Structure

    ''' <summary>
    ''' Field order and sizes must match the native layout because the block is marshalled from the
    ''' lParam pointer; IntPtr fields keep handle-sized members correct on both 32-bit and 64-bit
    ''' processes.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Protected Structure NMCUSTOMDRAW
        Public hdr As NMHDR
        Public dwDrawStage As Integer
        Public hdc As IntPtr
        Public rc As RECT
        Public dwItemSpec As IntPtr
        Public uItemState As UInt32
        Public lItemParam As IntPtr
    End Structure

    ''' <summary>
    ''' Toolbar-specific extension of the custom-draw block; nmcd must stay first so the same
    ''' pointer yields both the common and the toolbar fields. Only nmcd is read here.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Protected Structure NMTBCUSTOMDRAW
        Public nmcd As NMCUSTOMDRAW
        Public hbrMonoDither As IntPtr
        Public hbrLines As IntPtr
        Public hpenLines As IntPtr
        Public clrText As Integer
        Public clrMark As Integer
        Public clrTextHighlight As Integer
        Public clrBtnFace As Integer
        Public clrBtnHighlight As Integer
        Public clrHighlightHotTrack As Integer
        Public rcText As RECT
        Public nStringBkMode As Integer
        Public nHLStringBkMode As Integer
    End Structure
#End Region


#Region " Declarations... "
    ''' <summary>
    ''' Shared theme helper: reports whether theming is on, draws theme parts, text and parent
    ''' backgrounds, and raises ThemeChanged.
    ''' </summary>
    Protected WithEvents myThemePaint As New ThemeControlPaint

    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Protected Shared Function SendMessage(ByVal hWnd As IntPtr, _
        ByVal wMsg As Integer, ByVal wParam As Integer, _
        ByVal lParam As Object) As Integer
    End Function
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Flat appearance is fixed at construction; the shadowed Appearance property below keeps it
    ''' from being changed afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.Appearance = Windows.Forms.ToolBarAppearance.Flat
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Shadows the base property so the designer shows Flat as the default; the getter reports the
    ''' base value and the setter discards any assignment.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(System.Windows.Forms. _
        ToolBarAppearance), "Flat")> Public Shadows Property Appearance() _
        As Windows.Forms.ToolBarAppearance
        Get
            Return MyBase.Appearance
        End Get
        Set(ByVal Value As Windows.Forms.ToolBarAppearance)

        End Set
    End Property
#End Region

    ''' <summary>
    ''' Base processing runs first, so the result set by CustomDraw replaces whatever the base
    ''' handler returned. When the theme is not supported, every message takes the base path
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms. _
     Message)
        MyBase.WndProc(m)

        If myThemePaint.ThemeSupported Then

            Select Case m.Msg
                ' A WM_NOTIFY arriving here comes from a child window; its custom-draw code is
                ' matched but nothing is drawn for it.
                Case WindowsMessage.WM_NOTIFY
                    Dim hdr As NMHDR = CType(m.GetLParam(GetType( _
                     NMHDR)), NMHDR)
                    Select Case hdr.code
                        Case NotificationMessages.NM_CUSTOMDRAW
                    End Select
                ' The toolbar's own notifications come back reflected as OCM_NOTIFY, and only
                ' these drive theme drawing.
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
        ' Starting from zero (CDRF_DODEFAULT) means any stage not handled below, or an item that
        ' fails, is drawn by the toolbar itself.
        m.Result = IntPtr.Zero
        Dim nmcd As NMTBCUSTOMDRAW = CType(m.GetLParam(GetType( _
         NMTBCUSTOMDRAW)), NMTBCUSTOMDRAW)

        ' Ignores notifications that did not originate from this toolbar's window.
        If Not nmcd.nmcd.hdr.hwndFrom = Me.Handle Then Exit Sub

        Select Case nmcd.nmcd.dwDrawStage
            Case CustomDrawDrawStateFlags.CDDS_PREPAINT
                ' Asks the toolbar to send an ITEMPREPAINT notification for each button in this
                ' paint cycle.
                m.Result = CType(CustomDrawReturnFlags. _
                 CDRF_NOTIFYITEMDRAW, IntPtr)
            Case CustomDrawDrawStateFlags.CDDS_ITEMPREPAINT
                Dim customDrawn As Boolean = False
                Dim g As Graphics = Nothing
                Try
                    g = Graphics.FromHdc(nmcd.nmcd.hdc)

                    ' Converts the native left/top/right/bottom RECT into a location and size; for
                    ' example, left 10 and right 46 give a width of 36.
                    Dim rcItem As New Rectangle( _
                     New System.Drawing.Point(nmcd.nmcd.rc.left, nmcd.nmcd.rc.top), _
                     New System.Drawing.Size(nmcd.nmcd.rc.right - _
                     nmcd.nmcd.rc.left, _
                     nmcd.nmcd.rc.bottom - _
                     nmcd.nmcd.rc.top))

                    Dim btn As ToolBarButton = Nothing

                    ' The native item is matched to a ToolBarButton by equal bounds; if no button
                    ' matches, nothing is drawn here and customDrawn stays False.
                    For Each c As ToolBarButton In Me.Buttons
                        If c.Rectangle.Equals(rcItem) Then
                            btn = c
                            Exit For
                        End If
                    Next

                    If Not btn Is Nothing Then
                        Dim blnDropDown As Boolean = False
                        Dim rcDropDown As Rectangle
                        If btn.Style = ToolBarButtonStyle.DropDownButton _
                            Then blnDropDown = True
                        ' A drop-down button is split into a main area and a 13-pixel arrow strip
                        ' on its right; for example, width 36 at left 10 gives a 23-pixel main
                        ' area and a strip from x 33 to 46.
                        If blnDropDown Then
                            rcItem.Width = rcItem.Width - 13

                            rcDropDown = _
                             New Rectangle(New System.Drawing.Point(rcItem.Left + rcItem. _
                             Width, rcItem.Top), New Size(13, rcItem.Height))
                        End If

                        Dim itemState As CustomDrawItemState = CType( _
                         nmcd.nmcd.uItemState, CustomDrawItemState)

                        ' Matches whole values, not single bits: only exactly CDIS_HOT, exactly
                        ' CDIS_CHECKED, or exactly both reach these cases. Any other mix, such as
                        ' CDIS_HOT Or CDIS_FOCUS (&H50), falls to Case Else.
                        Select Case itemState
                            Case CustomDrawItemState.CDIS_HOT
                                If blnDropDown Then
                                    ' While the left button is held over the arrow strip, the
                                    ' arrow is drawn pressed and the main part hot; otherwise both
                                    ' parts are drawn hot.
                                    If rcDropDown.Contains(PointToClient( _
                                     Me.MousePosition)) And Control. _
                                     MouseButtons = Windows.Forms. _
                                     MouseButtons.Left Then
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_HOT, g, rcItem)
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_PRESSED, g, rcDropDown)
                                        End With
                                    Else
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_HOT, g, rcItem)
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_HOT, g, rcDropDown)
                                        End With
                                    End If
                                Else
                                    With myThemePaint
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_BUTTON, ThemeXP.UxThemeToolBarStates.TS_HOT, g, rcItem)
                                    End With
                                End If
                            Case CustomDrawItemState.CDIS_CHECKED
                                If blnDropDown Then
                                    With myThemePaint
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_CHECKED, g, rcItem)
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_CHECKED, g, rcDropDown)
                                    End With
                                Else
                                    With myThemePaint
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_BUTTON, ThemeXP.UxThemeToolBarStates.TS_CHECKED, g, rcItem)
                                    End With
                                End If
                            Case CustomDrawItemState.CDIS_CHECKED Or _
                             CustomDrawItemState.CDIS_HOT
                                If blnDropDown Then
                                    With myThemePaint
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, g, rcItem)
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, g, rcDropDown)
                                    End With
                                Else
                                    With myThemePaint
                                        .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_BUTTON, ThemeXP.UxThemeToolBarStates.TS_HOTCHECKED, g, rcItem)
                                    End With
                                End If
                            Case Else
                                ' Remaining states are drawn pressed when CDIS_SELECTED is set and
                                ' normal otherwise.
                                If (0 < (itemState And CustomDrawItemState. _
                                 CDIS_SELECTED)) Then
                                    If blnDropDown Then
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_PRESSED, g, rcItem)
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_PRESSED, g, rcDropDown)
                                        End With
                                    Else
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_BUTTON, ThemeXP.UxThemeToolBarStates.TS_PRESSED, g, rcItem)
                                        End With
                                    End If
                                Else
                                    If blnDropDown Then
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, ThemeXP.UxThemeToolBarStates.TS_NORMAL, g, rcItem)
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTONDROPDOWN, ThemeXP.UxThemeToolBarStates.TS_NORMAL, g, rcDropDown)
                                        End With
                                    Else
                                        With myThemePaint
                                            .DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_BUTTON, ThemeXP.UxThemeToolBarStates.TS_NORMAL, g, rcItem)
                                        End With
                                    End If
                                End If
                        End Select

                        'Imageリストの取得とイメージのサイズ決定
                        Dim bmp As Bitmap = Nothing
                        ' Starts with zero size, so without an ImageList the icon box stays empty
                        ' and the caption is laid out as if there were no image.
                        Dim rcIcon As New Rectangle

                        ' An index outside the ImageList draws no image, but rcIcon still takes
                        ' the list's image size. The caption is then laid out around that size.
                        If Not Me.ImageList Is Nothing Then
                            If (btn.ImageIndex >= 0) _
                             AndAlso (Me.ImageList.Images.Count > btn. _
                             ImageIndex) Then
                                bmp = CType(Me.ImageList.Images(btn. _
                                 ImageIndex), Bitmap)
                            End If

                            rcIcon.Size = Me.ImageList.ImageSize
                        End If

                        'イメージの位置決定
                        Select Case Me.TextAlign
                            Case ToolBarTextAlign.Right
                                ' Right alignment puts the icon 5 pixels in from the left, centred
                                ' vertically; for example, height 22 and icon 16 place it at top +
                                ' 3.
                                rcIcon.Location = New System.Drawing.Point(rcItem.Left + _
                                 5, CInt(((rcItem.Height - rcIcon.Height) / _
                                 2) + rcItem.Top))
                            Case ToolBarTextAlign.Underneath
                                ' Underneath alignment centres the icon horizontally, 3 pixels
                                ' below the top; for example, width 40 and icon 16 place it at
                                ' left + 12.
                                rcIcon.Location = New System.Drawing.Point(CInt(((rcItem.Width - _
                                 rcIcon.Width) / 2) + rcItem.Left), rcItem. _
                                 Top + 3)
                        End Select

                        ' Selected or checked buttons shift the icon one pixel right and down for
                        ' a pushed look; the caption layout below starts from this shifted
                        ' position.
                        If (0 < (itemState And CustomDrawItemState.CDIS_SELECTED) _
                            OrElse 0 < (itemState And CustomDrawItemState.CDIS_CHECKED)) _
                            Then
                            rcIcon.Offset(1, 1)
                        End If

                        'イメージの描画
                        If Not bmp Is Nothing Then
                            If btn.Enabled Then
                                g.DrawImage(bmp, rcIcon)
                            Else
                                ' Only X and Y are passed, so a disabled image is drawn at its own
                                ' size rather than at rcIcon's.
                                ControlPaint.DrawImageDisabled(g, bmp, rcIcon.X, rcIcon.Y, Color. _
                                 Transparent)
                            End If
                            ' ImageList は描くたびに新しい複製を返すので、ここで解放する
                            bmp.Dispose()
                        End If

                        'テキストの描画
                        If Not btn.Text = "" Then
                            ' Buttons with empty text skip caption drawing. With Right alignment,
                            ' the caption box starts just after the icon at the icon's height,
                            ' with a width equal to the item width minus the icon width minus 10;
                            ' for example, 80 and 16 give 54.
                            Dim rcText As New Rectangle
                            Dim alignText As ContentAlignment

                            Select Case Me.TextAlign
                                Case ToolBarTextAlign.Right
                                    rcText.Location = rcIcon.Location
                                    rcText.Offset(rcIcon.Width, 0)
                                    rcText.Size = New Size(rcItem.Width - _
                                     rcIcon.Width - 10, rcIcon.Height)
                                    alignText = ContentAlignment. _
                                     MiddleCenter
                                Case ToolBarTextAlign.Underneath
                                    ' With Underneath alignment, the caption spans the full button
                                    ' width below the icon, with a height equal to the item height
                                    ' minus the icon height minus 5; for example, 40 and 16 give
                                    ' 19, with text bottom-centred.
                                    rcText.Location = New System.Drawing.Point(rcItem.Left, _
                                     rcIcon.Top)
                                    rcText.Offset(0, rcIcon.Height)
                                    If (0 < (itemState And CustomDrawItemState. _
                                        CDIS_SELECTED) OrElse 0 < (itemState And _
                                        CustomDrawItemState. _
                                        CDIS_CHECKED)) Then
                                        rcText.Offset(1, 0)
                                    End If
                                    rcText.Size = New Size(rcItem.Width, _
                                     rcItem.Height - rcIcon.Height - 5)
                                    alignText = ContentAlignment. _
                                     BottomCenter
                            End Select

                            ' Later checks override earlier ones, so checked or selected (pressed)
                            ' outranks disabled, which outranks hot.
                            Dim pState As ThemeXP.UxThemeToolBarStates = ThemeXP. _
                                UxThemeToolBarStates.TS_NORMAL

                            If (itemState And CustomDrawItemState.CDIS_HOT) > 0 Then
                                pState = ThemeXP.UxThemeToolBarStates.TS_HOT
                            End If

                            If (itemState And CustomDrawItemState.CDIS_DISABLED) > 0 _
                                 Then
                                pState = ThemeXP.UxThemeToolBarStates.TS_DISABLED
                            End If

                            If (itemState And CustomDrawItemState.CDIS_CHECKED) > 0 _
                             OrElse 0 < (itemState And CustomDrawItemState. _
                             CDIS_SELECTED) Then
                                pState = ThemeXP.UxThemeToolBarStates.TS_PRESSED
                            End If

                            ' The caption is always drawn with the split-button part's text style,
                            ' whatever the button's own style.
                            myThemePaint.DrawThemeText(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SPLITBUTTON, pState, g, rcText, btn.Text, Me.Font, alignText)
                        End If

                        ' Set only after the whole item has been drawn, so an exception before
                        ' this point leaves the toolbar's default drawing in effect.
                        customDrawn = True
                    End If

                Catch ex As Exception

                Finally
                    g.Dispose()
                End Try

                ' Separators are repainted on every item notification: the parent background
                ' first, then the themed separator part, over each separator's rectangle. This
                ' runs whether or not a button was matched above.
                Try
                    g = Graphics.FromHdc(nmcd.nmcd.hdc)
                    For Each btn As ToolBarButton In Me.Buttons
                        If btn.Style = ToolBarButtonStyle.Separator Then
                            Dim r As Rectangle = btn.Rectangle
                            myThemePaint.DrawThemeParentBackground(Me. _
                             Handle, g, r)
                            myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Toolbar, ThemeXP.UxThemeToolBarParts.TP_SEPARATOR, ThemeXP.UxThemeToolBarStates.TS_NORMAL, g, r)
                        End If
                    Next
                Catch ex As Exception
                Finally
                    g.Dispose()
                End Try

                ' SKIPDEFAULT stops the toolbar from painting over the themed item.
                If customDrawn Then _
                    m.Result = CType(CustomDrawReturnFlags.CDRF_SKIPDEFAULT, _
                    IntPtr)
        End Select

    End Sub

    Private Sub myThemePaint_ThemeChanged(ByRef sender As Object) _
        Handles myThemePaint.ThemeChanged
        ' Repaints the whole control with the newly active theme.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System. _
     Windows.Forms.PaintEventArgs)
        ' With theming on, the parent's themed background is drawn into the clip area so the flat
        ' toolbar blends with its container; otherwise standard background painting is used.
        If Not myThemePaint.ThemeSupported Then
            MyBase.OnPaintBackground(pevent)
        Else
            myThemePaint.DrawThemeParentBackground(Me.Handle, pevent. _
             Graphics, pevent.ClipRectangle)
        End If
    End Sub

End Class
End Namespace
