' Paints buttons, radio buttons, check boxes, group boxes, header items and tree view glyphs,
' using the visual style functions wrapped by ThemeXP when they are available and falling back to
' ControlPaint and GDI+ drawing otherwise. Each public DrawX method first calls DrawThemeX, which
' throws as soon as any theme step fails, and on any exception draws the same item with
' DrawClassicX. Theme data handles are cached per parts class in a hashtable, created lazily and
' opened on the first draw. They are closed on Dispose and on WM_THEMECHANGED, after which theme
' support is checked again and ThemeChanged is raised. The low-level helpers borrow an HDC from
' the Graphics, call the theme functions, release the HDC in a Finally block and report success as
' a Boolean, which the DrawThemeX methods chain together.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.ControlPaint

Namespace ThemeControl
<Drawing.ToolboxBitmap(GetType(ThemeControlPaint), "ThemeControlPaint.bmp"), _
DefaultEvent("ThemeChanged"), _
System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.InheritanceDemand, PublicKey:="0x0024000004800000940000000602000000240000525341310004000001000100B17BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD1248BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5DBB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> Partial Public Class ThemeControlPaint
    Inherits Control

#Region "ThemeHandle"
    ''' <summary>
    ''' Cache of ThemeHandle objects keyed by ThemePartsClass. ReleaseAllThemeHandle sets it to
    ''' Nothing and GetThemeHandle builds a new one on the next request, so any code that reads this
    ''' field directly must allow for Nothing.
    ''' </summary>
    Protected colThemeHandle As New Hashtable
    ''' <summary>
    ''' Holds one theme data handle together with the class name string it is opened for. A new
    ''' instance starts closed, and IntPtr.Zero is the "not open" marker that both Open and Release
    ''' test.
    ''' </summary>
    Protected Class ThemeHandle
        Public Handle As IntPtr
        Public PartsClassName As String

        Public Sub New(ByVal PartsClass As String)
            PartsClassName = PartsClass
        End Sub

        ''' <summary>
        ''' Closes the handle only if it is open and then resets it to zero, so calling it twice, or
        ''' on a handle that was never opened, does nothing. Open can reopen the handle afterwards.
        ''' </summary>
        Public Sub Release()
            If Not Handle.Equals(IntPtr.Zero) Then
                ThemeXP.CloseThemeData(Handle)
                Handle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' Can be called any number of times: an open handle returns True at once without another
        ''' native call. When opening fails, Handle stays zero and False is returned, so the next
        ''' call tries again rather than caching the failure.
        ''' </summary>
        Public Function Open() As Boolean
            If Handle.Equals(IntPtr.Zero) Then
                Handle = ThemeXP.OpenThemeData(Handle, PartsClassName)
                If Handle.Equals(IntPtr.Zero) Then
                    Return False
                End If
                Return True
            Else
                Return True
            End If
        End Function
    End Class
    ''' <summary>
    ''' Returns the cached handle for partsclass, adding a new, still closed handle on the first
    ''' request; opening is left to InitializeThemeParts. The public overloads that take a
    ''' ThemePartsClass call this outside any Try block, so a value outside the enum surfaces as an
    ''' ApplicationException to their caller instead of as a False result.
    ''' </summary>
    Protected Overridable Function GetThemeHandle(ByVal partsclass As ThemePartsClass) As ThemeHandle
        ' The table is Nothing after ReleaseAllThemeHandle, which runs on Dispose and on every
        ' theme change, so it is recreated here on demand.
        If colThemeHandle Is Nothing Then
            colThemeHandle = New Hashtable
        End If
        If colThemeHandle.ContainsKey(partsclass) = False Then
            Select Case partsclass
                Case ThemePartsClass.Window
                    colThemeHandle.Add(ThemePartsClass.Window, New ThemeHandle("Window"))
                Case ThemePartsClass.Button
                    colThemeHandle.Add(ThemePartsClass.Button, New ThemeHandle("Button"))
                Case ThemePartsClass.Rebar
                    colThemeHandle.Add(ThemePartsClass.Rebar, New ThemeHandle("Rebar"))
                Case ThemePartsClass.Toolbar
                    colThemeHandle.Add(ThemePartsClass.Toolbar, New ThemeHandle("Toolbar"))
                Case ThemePartsClass.Status
                    colThemeHandle.Add(ThemePartsClass.Status, New ThemeHandle("Status"))
                Case ThemePartsClass.ListView
                    colThemeHandle.Add(ThemePartsClass.ListView, New ThemeHandle("ListView"))
                Case ThemePartsClass.Header
                    colThemeHandle.Add(ThemePartsClass.Header, New ThemeHandle("Header"))
                Case ThemePartsClass.Progress
                    colThemeHandle.Add(ThemePartsClass.Progress, New ThemeHandle("Progress"))
                Case ThemePartsClass.Tab
                    colThemeHandle.Add(ThemePartsClass.Tab, New ThemeHandle("Tab"))
                Case ThemePartsClass.TrackBar
                    colThemeHandle.Add(ThemePartsClass.TrackBar, New ThemeHandle("TrackBar"))
                Case ThemePartsClass.Tooltip
                    colThemeHandle.Add(ThemePartsClass.Tooltip, New ThemeHandle("Tooltip"))
                Case ThemePartsClass.Treeview
                    colThemeHandle.Add(ThemePartsClass.Treeview, New ThemeHandle("Treeview"))
                Case ThemePartsClass.Spin
                    colThemeHandle.Add(ThemePartsClass.Spin, New ThemeHandle("Spin"))
                Case ThemePartsClass.Scrollbar
                    colThemeHandle.Add(ThemePartsClass.Scrollbar, New ThemeHandle("Scrollbar"))
                Case ThemePartsClass.Edit
                    colThemeHandle.Add(ThemePartsClass.Edit, New ThemeHandle("Edit"))
                Case ThemePartsClass.ComboBox
                    colThemeHandle.Add(ThemePartsClass.ComboBox, New ThemeHandle("ComboBox"))
                Case ThemePartsClass.TaskBar
                    colThemeHandle.Add(ThemePartsClass.TaskBar, New ThemeHandle("TaskBar"))
                Case ThemePartsClass.TaskBand
                    colThemeHandle.Add(ThemePartsClass.TaskBand, New ThemeHandle("TaskBand"))
                Case ThemePartsClass.StartPanel
                    colThemeHandle.Add(ThemePartsClass.StartPanel, New ThemeHandle("StartPanel"))
                Case ThemePartsClass.ExplorerBar
                    colThemeHandle.Add(ThemePartsClass.ExplorerBar, New ThemeHandle("ExplorerBar"))
                ' Every one of the twenty ThemePartsClass members has its own Case above, so this
                ' branch is reached only by an integer cast to the enum outside its defined range.
                Case Else
                    Throw New ApplicationException("This theme parts is not supported.")
            End Select 'partsclass
        End If
        Return DirectCast(colThemeHandle.Item(partsclass), ThemeHandle)
    End Function
#End Region

#Region "Initialize, Dispose, ThemeSupport"
    ''' <summary>
    ''' Theme support is checked once here; no theme data is opened until something is drawn.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeThemeSupported()
    End Sub
    ''' <summary>
    ''' Closes every cached theme handle before the base class disposes, whatever the disposing flag
    ''' is.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Me.ReleaseAllThemeHandle()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Set by InitializeThemeSupported and cleared by InitializeThemeParts when opening a handle
    ''' throws. Every theme path tests it through ThemeSupported, so once it is False all drawing
    ''' goes the classic way until a WM_THEMECHANGED runs the check again.
    ''' </summary>
    Private blnThemeSupported As Boolean
    Public ReadOnly Property ThemeSupported() As Boolean
        Get
            Return blnThemeSupported
        End Get
    End Property
    ''' <summary>
    ''' Any exception from the support check counts as "not supported", so building the control
    ''' never fails because of it. The method is Overridable, so a derived class can replace the
    ''' detection.
    ''' </summary>
    Protected Overridable Sub InitializeThemeSupported()
        Try
            blnThemeSupported = ThemeXP.IsSupported()
        Catch ex As Exception
            blnThemeSupported = False
        End Try
    End Sub
    ''' <summary>
    ''' Gate in front of every low-level theme call. It returns False without touching the handle
    ''' when themes are off, and otherwise returns the result of Open. An exception while opening
    ''' turns theme support off for the whole control, not just for this parts class.
    ''' </summary>
    Protected Function InitializeThemeParts(ByRef themeh As ThemeHandle) As Boolean
        Dim blnValue As Boolean = False
        If blnThemeSupported Then
            Try
                blnValue = themeh.Open()
            Catch ex As Exception
                blnValue = False
                blnThemeSupported = False
            End Try
        End If
        Return blnValue
    End Function

    ''' <summary>
    ''' Closes each cached handle and swallows each per-handle exception, so one failure does not
    ''' stop the rest; then it drops the table. ThemeHandle objects fetched before this call are no
    ''' longer in the cache, so callers must get a handle again through GetThemeHandle, because only
    ''' handles in the new table are closed later.
    ''' </summary>
    Public Sub ReleaseAllThemeHandle()
        If colThemeHandle Is Nothing = False Then
            Dim myEnumerator As IDictionaryEnumerator = colThemeHandle.GetEnumerator()
            While myEnumerator.MoveNext()
                Try
                    DirectCast(myEnumerator.Value, ThemeHandle).Release()
                Catch ex As Exception
                End Try
            End While
            colThemeHandle = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each member maps one-to-one to a class name string in GetThemeHandle. A new member needs a
    ''' matching Case there, or GetThemeHandle throws for it.
    ''' </summary>
    Public Enum ThemePartsClass As Integer
        Window
        Button
        Rebar
        Toolbar
        Status
        ListView
        Header
        Progress
        Tab
        TrackBar
        Tooltip
        Treeview
        Spin
        Scrollbar
        Edit
        ComboBox
        TaskBar
        TaskBand
        StartPanel
        ExplorerBar
    End Enum

#Region "ThemeControlPaint"
    ''' <summary>
    ''' The theme functions return HRESULT codes. Only zero is treated as success here, so any other
    ''' value, including non-zero success codes, makes the calling helper return False.
    ''' </summary>
    Protected Const S_OK As Integer = 0
    Protected Const WM_THEMECHANGED As Integer = &H31A

    ' >Inst: UXTheme Event
    Public Delegate Sub ThemeChangedEventHandler(ByRef sender As Object)
    ''' <summary>
    ''' Raised after the old handles are closed and support has been checked again, so a handler
    ''' that repaints at once already uses the new theme state.
    ''' </summary>
    Public Event ThemeChanged As ThemeChangedEventHandler

    ''' <summary>
    ''' The base class handles the message first. On a theme change the cached handles belong to the
    ''' old theme, so they are closed; they are reopened lazily by the next draw. Support is checked
    ''' again because it may have changed as well.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If m.Msg = WM_THEMECHANGED Then
            Me.ReleaseAllThemeHandle()
            Me.InitializeThemeSupported()
            RaiseEvent ThemeChanged(Me)
        End If
    End Sub
#End Region

#Region "ThemeManager Call"
    ''' <summary>
    ''' Asks the parent of the window given by hwnd to paint the bounds area into g, so a
    ''' transparent control can show what lies behind it. It returns False when themes are off, when
    ''' the call returns anything but S_OK, or on an exception.
    ''' </summary>
    Public Function DrawThemeParentBackground(ByVal hwnd As IntPtr, ByVal g As Graphics, ByVal bounds As Rectangle) As Boolean
        Dim result As New Integer
        Dim b As Boolean = False
        ' hdc starts as zero. If GetHdc throws, the Finally block still calls ReleaseHdc, and that
        ' call's own exception is swallowed, so the failure shows only as a False result.
        Dim hdc As New IntPtr
        b = Me.ThemeSupported
        If b = True Then
            Try
                hdc = g.GetHdc()
                result = ThemeXP.DrawThemeParentBackground(hwnd, hdc, RectangleToRECT(bounds))
                If result <> S_OK Then
                    b = False
                End If
            Catch ex As Exception
                b = False
            Finally
                Try
                    ' While the HDC is held, the Graphics object cannot be used for drawing, so it
                    ' must be released here before the caller goes on with GDI+ calls such as
                    ' DrawImage or DrawFocusRectangle.
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return b
    End Function

    ''' <summary>
    ''' Core drawing helper. It makes sure the handle is open, paints the background of the given
    ''' part and state into bounds, and, when checkContentsBounds is True, also fetches the content
    ''' rectangle that lies inside the part's borders. It returns True only if every requested step
    ''' returned S_OK, and the HDC is always released before it returns.
    ''' </summary>
    Protected Function DrawThemeParts(ByRef themeh As ThemeHandle, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByRef contentsBounds As Rectangle, Optional ByVal checkContentsBounds As Boolean = False) As Boolean
        Dim b As Boolean = False
        Dim result As New Integer
        Dim hdc As New IntPtr
        Dim rect As New ThemeXP.RECT
        b = Me.InitializeThemeParts(themeh)
        If b = True Then
            Try
                hdc = g.GetHdc()
                'Draw Parts
                Dim boundsRect As ThemeXP.RECT = RectangleToRECT(bounds)
                ' The same rectangle is passed as both the target and the clip rectangle, so
                ' nothing is painted outside bounds.
                result = ThemeXP.DrawThemeBackground(themeh.Handle, hdc, parts, state, boundsRect, boundsRect)
                If result <> S_OK Then
                    b = False
                    ' Exit Try leaves the Try block at once, but the Finally block still runs and
                    ' releases the HDC.
                    Exit Try
                End If

                If checkContentsBounds = True Then
                    'Measure Contents
                    result = ThemeXP.GetThemeBackgroundContentRect(themeh.Handle, hdc, parts, state, boundsRect, rect)
                    ' contentsBounds is written before the result is checked, so after a failure
                    ' it holds whatever the native call left in rect. Callers use it only when
                    ' True is returned, as DrawThemeButton and DrawThemeHeaderItem do.
                    contentsBounds = RECTtoRectangle(rect)
                    If result <> S_OK Then
                        b = False
                        Exit Try
                    End If
                End If
            Catch ex As Exception
                b = False
            Finally
                Try
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return b
    End Function
    ''' <summary>
    ''' Draws text with the theme's colors and effects for the given part and state, and optionally
    ''' measures it into MeasureBounds. The text is drawn with the font selected into the DC, so the
    ''' .NET font is turned into a GDI font and selected first. Success requires the handle to open
    ''' and every call to return S_OK.
    ''' </summary>
    Protected Function DrawThemeText(ByRef themeh As ThemeHandle, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal font As Font, ByVal flag As Integer, ByRef MeasureBounds As Rectangle, Optional ByVal checkMeasureBounds As Boolean = False) As Boolean
        Dim b As Boolean = False
        Dim result As New Integer
        Dim hdc As New IntPtr
        Dim MeasureRect As New ThemeXP.RECT
        b = Me.InitializeThemeParts(themeh)
        If b = True Then
            Try
                hdc = g.GetHdc()
                'Draw Text
                Dim rect As ThemeXP.RECT = RectangleToRECT(bounds)
                ' ToHfont creates a GDI font object that the garbage collector does not free; the
                ' inner Finally block deletes it.
                Dim hfont As IntPtr = font.ToHfont()
                ' SelectObject returns the font that was selected before, and it is kept so that
                ' it can be put back.
                Dim oldfont As IntPtr = ThemeXP.SelectObject(hdc, hfont)
                Try
                    ' A length of -1 passes the whole string. flag carries the alignment,
                    ' single-line and ellipsis bits built by the callers.
                    result = ThemeXP.DrawThemeText(themeh.Handle, hdc, parts, state, text, -1, flag, ThemeXP.DrawTextAdditionalFlags.NULL, rect)
                    If result <> S_OK Then
                        b = False
                        Exit Try
                    End If

                    If checkMeasureBounds = True Then
                        'Measure Text
                        result = ThemeXP.GetThemeTextExtent(themeh.Handle, hdc, parts, state, text, -1, flag, rect, MeasureRect)
                        MeasureBounds = RECTtoRectangle(MeasureRect)
                        If result <> S_OK Then
                            b = False
                            Exit Try
                        End If
                    End If
                Finally
                    ' The previous font is selected back before hfont is deleted, because a GDI
                    ' object should not be deleted while it is still selected into a DC. Swapping
                    ' these two lines would break that order.
                    ThemeXP.SelectObject(hdc, oldfont)
                    ThemeXP.DeleteObject(hfont)
                End Try
            Catch ex As Exception
                b = False
            Finally
                Try
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return b
    End Function
#End Region

#Region "DrawThemeParts Series"
    Public Function DrawThemeParts(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle) As Boolean
        ' Draw-only overload. The Nothing passed to the ByRef Rectangle becomes a temporary
        ' default Rectangle, and the content rectangle is not requested.
        Return Me.DrawThemeParts(GetThemeHandle(partsclass), parts, state, g, bounds, Nothing, False)
    End Function
    Public Function DrawThemeParts(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByRef contentsBounds As Rectangle) As Boolean
        ' Same as above, but also returns the part's content rectangle through contentsBounds.
        Return Me.DrawThemeParts(GetThemeHandle(partsclass), parts, state, g, bounds, contentsBounds, True)
    End Function
    Public Function DrawThemeText(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal font As Font, ByVal textAlign As ContentAlignment, ByRef MeasureBounds As Rectangle) As Boolean
        Dim flag As Integer
        ' Example: textAlign TopLeft gives TOP Or LEFT, and SINGLE_LINE and WORD_ELLIPSIS are
        ' always added, so text never wraps and is cut with an ellipsis at a word end.
        flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
               ThemeXP.DrawTextFlags.SINGLE_LINE Or _
               ThemeXP.DrawTextFlags.WORD_ELLIPSIS
        Return Me.DrawThemeText(GetThemeHandle(partsclass), parts, state, g, bounds, text, font, flag, MeasureBounds, True)
    End Function
    Public Function DrawThemeText(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal font As Font, ByVal textAlign As Drawing.ContentAlignment) As Boolean
        Dim flag As Integer
        flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
               ThemeXP.DrawTextFlags.SINGLE_LINE Or _
               ThemeXP.DrawTextFlags.WORD_ELLIPSIS
        ' Same flags as the measuring overload, but no measurement is requested.
        Return Me.DrawThemeText(GetThemeHandle(partsclass), parts, state, g, bounds, text, font, flag, Nothing, False)
    End Function
#End Region

#Region "GetThemePartsTrueSize Series"
    Public Function GetThemePartsTrueSize(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByRef partsSize As Size) As Boolean
        ' Resolves the cached handle for partsclass and delegates to the protected overload.
        Return Me.GetThemePartsTrueSize(GetThemeHandle(partsclass), parts, state, g, partsSize)
    End Function
    ''' <summary>
    ''' TS_TRUE で部品の本来のサイズを得る。partsSize は成功した時だけ書き換える。
    ''' </summary>
    Protected Function GetThemePartsTrueSize(ByRef themeh As ThemeHandle, ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, ByRef partsSize As Size) As Boolean
        Dim b As Boolean = False
        Dim result As New Integer
        Dim hdc As New IntPtr
        Dim sz As New ThemeXP.SIZE
        b = Me.InitializeThemeParts(themeh)
        If b = True Then
            Try
                hdc = g.GetHdc()
                ' An empty RECT is passed because only the TS_TRUE size is asked for. partsSize
                ' keeps its old value when the call fails.
                result = ThemeXP.GetThemePartSize(themeh.Handle, hdc, parts, state, New ThemeXP.RECT, ThemeXP.THEMESIZE.TS_TRUE, sz)
                If result = S_OK Then
                    partsSize = New Size(sz.Width, sz.Height)
                Else
                    b = False
                End If
            Catch ex As Exception
                b = False
            Finally
                Try
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return b
    End Function
#End Region



    ''' <summary>
    ''' Draws nothing when image is Nothing. The clip is narrowed to bounds, so an image larger than
    ''' the area is cut off; the original clip is restored in Finally, and drawing exceptions are
    ''' swallowed.
    ''' </summary>
    Public Sub DrawImage(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal image As Bitmap, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal gray As Boolean = False)
        Dim left As Integer, top As Integer, reg As Region, oreg As Region
        If image Is Nothing = False Then
            oreg = g.Clip
            reg = New Region(bounds)
            Try
                g.Clip = reg

                ' Horizontal position. Example: bounds left 10, width 100, image width 16 centered
                ' gives 10 + 50 - 8 = 52. With width 101 the sum is 52.5, and CInt rounds half to
                ' even, giving 52. If imageAlign is none of the nine values, left stays 0.
                Select Case imageAlign
                    Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                        left = bounds.Left
                    Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                        left = CInt(bounds.Left + bounds.Width / 2 - image.Width / 2)
                    Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                        left = bounds.Right - image.Width
                End Select
                ' Vertical position, worked out the same way. Example: top 20, height 40, image
                ' height 16 gives 20 + 20 - 8 = 32; Bottom alignment gives 60 - 16 = 44.
                Select Case imageAlign
                    Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                        top = bounds.Top
                    Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                        top = CInt(bounds.Top + bounds.Height / 2 - image.Height / 2)
                    Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                        top = bounds.Bottom - image.Height
                End Select

                If gray = True Then
                    ' Draws the image in its disabled look, with a transparent background.
                    System.Windows.Forms.ControlPaint.DrawImageDisabled(g, image, left, top, Color.Transparent)
                Else
                    g.DrawImage(image, New Point(left, top))
                End If
            Catch ex As Exception
            Finally
                g.Clip = oreg
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draws text with GDI+. Horizontal and vertical alignment come from textAlign, long text is
    ''' cut with an ellipsis character, and an ampersand underlines the next character. It returns
    ''' at once when the text is Nothing or empty or when the font is Nothing.
    ''' </summary>
    Public Sub DrawText(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal forecolor As Color, ByVal font As Font, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal Disable As Boolean = False)
        Dim sf As System.Drawing.StringFormat
        If text Is Nothing OrElse text.Equals("") = True OrElse font Is Nothing Then
            Exit Sub
        End If
        sf = New Drawing.StringFormat
        Select Case textAlign
            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                sf.Alignment = StringAlignment.Near
            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                sf.Alignment = StringAlignment.Center
            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                sf.Alignment = StringAlignment.Far
        End Select
        Select Case textAlign
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                sf.LineAlignment = StringAlignment.Near
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                sf.LineAlignment = StringAlignment.Center
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                sf.LineAlignment = StringAlignment.Far
        End Select
        With sf
            .Trimming = StringTrimming.EllipsisCharacter
            .HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        End With
        If Disable = True Then
            ' DrawStringDisabled is ControlPaint's disabled-text routine, callable without
            ' qualification because of the ControlPaint import at the top.
            DrawStringDisabled(g, text, font, forecolor, New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), sf)
        Else
            g.DrawString(text, font, New SolidBrush(forecolor), New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), sf)
        End If
    End Sub

    ''' <summary>
    ''' Turns a Rectangle into edge coordinates. Right and Bottom are exclusive edges, as in Win32:
    ''' Rectangle(10, 20, 100, 40) becomes RECT 10, 20, 110, 60.
    ''' </summary>
    Protected Overloads Shared Function RectangleToRECT(ByVal value As Rectangle) As ThemeXP.RECT
        Dim result As ThemeXP.RECT
        result.Left = value.Left
        result.Top = value.Top
        result.Right = value.Right
        result.Bottom = value.Bottom
        Return result
    End Function
    ''' <summary>
    ''' Inverse of RectangleToRECT: RECT 10, 20, 110, 60 becomes Rectangle(10, 20, 100, 40). A RECT
    ''' whose right edge lies left of its left edge gives a negative width.
    ''' </summary>
    Protected Overloads Shared Function RECTtoRectangle(ByVal value As ThemeXP.RECT) As Rectangle
        Dim result As New Rectangle
        result.Location = New Point(value.Left, value.Top)
        result.Width = value.Right - value.Left
        result.Height = value.Bottom - value.Top
        Return result
    End Function

    ''' <summary>
    ''' Combines one vertical flag and one horizontal flag for a ContentAlignment. Example:
    ''' MiddleRight gives VCENTER Or RIGHT. A value outside the nine members matches no Case and
    ''' gives 0.
    ''' </summary>
    Protected Overloads Shared Function ContentAlignmentToDrawTextFlags(ByVal textAlign As ContentAlignment) As Integer
        Dim result As Integer = 0
        Select Case textAlign
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                result = result Or ThemeXP.DrawTextFlags.TOP
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                result = result Or ThemeXP.DrawTextFlags.VCENTER
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                result = result Or ThemeXP.DrawTextFlags.BOTTOM
        End Select
        Select Case textAlign
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                result = result Or ThemeXP.DrawTextFlags.LEFT
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                result = result Or ThemeXP.DrawTextFlags.CENTER
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                result = result Or ThemeXP.DrawTextFlags.RIGHT
        End Select
        Return result
    End Function
#End Region

#Region "Button"
    ''' <summary>
    ''' Tries the theme look first. Any exception, including the one DrawThemeButton throws when a
    ''' theme step fails, leads to the classic button being drawn over the same bounds, covering
    ''' whatever the theme path had painted so far.
    ''' </summary>
    Public Sub DrawButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub
    ''' <summary>
    ''' Paints the push-button part, passing the ButtonState value unchanged as the theme state, and
    ''' takes its content rectangle. The image, the text and the focus rectangle are then placed
    ''' inside that content rectangle. Any failed step leaves b False, and the method throws at the
    ''' end so that DrawButton can fall back.
    ''' </summary>
    Public Sub DrawThemeButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim b As Boolean = False
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        If Me.ThemeSupported Then
            b = Me.DrawThemeParts(themeh, ThemeXP.BP_PARTS.BP_PUSHBUTTON, state, g, bounds, contentsBounds, True)
        End If
        Dim flag As Integer
        Dim measureBounds As Rectangle
        If b = True Then
            ' The image is grayed only for ButtonState.Disabled; DrawImage swallows its own
            ' errors, so it never clears b.
            Me.DrawImage(g, contentsBounds, image, imageAlign, state = ButtonState.Disabled)
            If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
                flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
                       ThemeXP.DrawTextFlags.SINGLE_LINE Or _
                       ThemeXP.DrawTextFlags.WORD_ELLIPSIS
                ' The text uses the theme's text color for the same part and state, inside the
                ' content rectangle. Its result decides whether the focus rectangle is drawn.
                b = Me.DrawThemeText(themeh, ThemeXP.BP_PARTS.BP_PUSHBUTTON, state, g, contentsBounds, text, font, flag, measureBounds, False)
            End If
        End If
        If b = True Then
            If focus = True Then
                System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, contentsBounds)
            End If
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeButton")
        End If
    End Sub
    ''' <summary>
    ''' Classic fallback. The theme state is mapped to the WinForms ButtonState, and Hot and
    ''' Defaulted draw as Normal. With focus, the face is inset by 1 pixel and a 1-pixel black
    ''' border is drawn around it. The image and text go into an area inset by 4 pixels.
    ''' </summary>
    Public Sub DrawClassicButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim classicState As System.Windows.Forms.ButtonState
        Select Case state
            Case ButtonState.Pressed
                classicState = System.Windows.Forms.ButtonState.Pushed
            Case ButtonState.Disabled
                classicState = System.Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = System.Windows.Forms.ButtonState.Normal
        End Select
        Dim disabled As Boolean
        Dim textColor As Color
        Dim contentsBounds As Rectangle
        If focus = True Then
            System.Windows.Forms.ControlPaint.DrawButton(g, New Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - 2, bounds.Height - 2), classicState)
            System.Windows.Forms.ControlPaint.DrawBorder(g, bounds, Color.Black, ButtonBorderStyle.Solid)
        Else
            System.Windows.Forms.ControlPaint.DrawButton(g, bounds, classicState)
        End If
        ' Contents are drawn only when both sides exceed 4. Example: bounds (0, 0, 40, 20) gives a
        ' contents area of (4, 4, 32, 12).
        If bounds.Width > 4 AndAlso bounds.Height > 4 Then
            disabled = (state = ButtonState.Disabled)
            contentsBounds = New Rectangle(bounds.X + 4, bounds.Y + 4, bounds.Width - 8, bounds.Height - 8)
            Me.DrawImage(g, contentsBounds, image, imageAlign, disabled)
            textColor = SystemColors.ControlText
            If disabled = True Then
                ' DrawText also receives disabled = True, so it draws through DrawStringDisabled.
                textColor = SystemColors.ControlLight
            End If
            Me.DrawText(g, contentsBounds, text, textColor, font, textAlign, disabled)
            If focus = True Then
                System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, contentsBounds)
            End If
        End If
    End Sub
#End Region

#Region "RadioButton"
    Public Sub DrawRadioButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        ' Same theme-then-classic pattern as DrawButton, for radio buttons.
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeRadioButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicRadioButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub
    ''' <summary>
    ''' Asks the theme for the true size of the radio glyph, paints the glyph in a strip of that
    ''' width spanning the full height, and puts the image and text to its right after a 4-pixel
    ''' gap. It throws when a step fails so that DrawRadioButton can fall back.
    ''' </summary>
    Public Sub DrawThemeRadioButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim partsSize As Size
        Dim b As Boolean = False
        Dim textBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        If Me.ThemeSupported Then
            b = Me.GetThemePartsTrueSize(themeh, ThemeXP.BP_PARTS.BP_RADIOBUTTON, state, g, partsSize)
        End If
        Dim flag As Integer
        If b = True Then
            b = Me.DrawThemeParts(themeh, ThemeXP.BP_PARTS.BP_RADIOBUTTON, state, g, New Rectangle(bounds.Left, bounds.Top, partsSize.Width, bounds.Height), Nothing, False)
        End If
        ' Example: bounds (0, 0, 120, 20) and a glyph width of 13 give the glyph strip (0, 0, 13,
        ' 20) and the text area (17, 0, 103, 20). If the size query failed, partsSize is zero
        ' here, but b is False, so this area is not used.
        textBounds = New Rectangle(bounds.Left + partsSize.Width + 4, bounds.Top, bounds.Width - 4 - partsSize.Width, bounds.Height)
        If b = True Then
            ' The image is grayed for both disabled states, checked or not.
            Me.DrawImage(g, textBounds, image, imageAlign, state = RadioButtonState.UnCheckedDisabled OrElse state = RadioButtonState.CheckedDisabled)
            If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
                flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
                       ThemeXP.DrawTextFlags.SINGLE_LINE Or _
                       ThemeXP.DrawTextFlags.WORD_ELLIPSIS
                b = Me.DrawThemeText(themeh, ThemeXP.BP_PARTS.BP_RADIOBUTTON, state, g, textBounds, text, font, flag, Nothing, False)
            End If
        End If
        If b = True Then
            If focus = True Then
                System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, textBounds)
            End If
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeRadioButton")
        End If
    End Sub
    ''' <summary>
    ''' Classic fallback with a fixed 13-pixel glyph and a text offset of 17, the same 13 + 4 layout
    ''' as the theme path. Pressed maps to Pushed and Disabled to Inactive. Because ButtonState is a
    ''' flags enum, the Checked bit is then Or-ed in for every checked state.
    ''' </summary>
    Public Sub DrawClassicRadioButton(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim disabled As Boolean
        Dim classicState As System.Windows.Forms.ButtonState
        Select Case state
            Case RadioButtonState.UnCheckedPressed, RadioButtonState.CheckedPressed
                classicState = System.Windows.Forms.ButtonState.Pushed
            Case RadioButtonState.UnCheckedDisabled, RadioButtonState.CheckedDisabled
                classicState = System.Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = System.Windows.Forms.ButtonState.Normal
        End Select
        Select Case state
            Case RadioButtonState.CheckedNormal, RadioButtonState.CheckedHot, RadioButtonState.CheckedPressed, RadioButtonState.CheckedDisabled
                classicState = classicState Or System.Windows.Forms.ButtonState.Checked
        End Select
        Dim textColor As Color
        Dim textBounds As Rectangle
        ' The glyph is 13 pixels wide but as tall as bounds; ControlPaint.DrawRadioButton fits the
        ' glyph into that rectangle.
        System.Windows.Forms.ControlPaint.DrawRadioButton(g, New Rectangle(bounds.Left, bounds.Top, 13, bounds.Height), classicState)
        textBounds = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        disabled = (state = RadioButtonState.UnCheckedDisabled OrElse state = RadioButtonState.CheckedDisabled)
        Me.DrawImage(g, textBounds, image, imageAlign, disabled)
        textColor = SystemColors.ControlText
        If disabled = True Then
            textColor = SystemColors.ControlLight
        End If
        Me.DrawText(g, textBounds, text, textColor, font, textAlign, disabled)
        If focus = True Then
            System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, textBounds)
        End If
    End Sub
#End Region

#Region "CheckBox"
    Public Sub DrawCheckBox(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        ' Same theme-then-classic pattern as DrawButton, for check boxes.
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeCheckBox(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicCheckBox(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub
    ''' <summary>
    ''' Same layout as DrawThemeRadioButton, but with the check box part; the three disabled states
    ''' gray the image.
    ''' </summary>
    Public Sub DrawThemeCheckBox(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim partsSize As Size
        Dim b As Boolean = False
        Dim textBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        If Me.ThemeSupported Then
            b = Me.GetThemePartsTrueSize(themeh, ThemeXP.BP_PARTS.BP_CHECKBOX, state, g, partsSize)
        End If
        Dim flag As Integer
        If b = True Then
            b = Me.DrawThemeParts(themeh, ThemeXP.BP_PARTS.BP_CHECKBOX, state, g, New Rectangle(bounds.Left, bounds.Top, partsSize.Width, bounds.Height), Nothing, False)
        End If
        textBounds = New Rectangle(bounds.Left + partsSize.Width + 4, bounds.Top, bounds.Width - 4 - partsSize.Width, bounds.Height)
        If b = True Then
            Me.DrawImage(g, textBounds, image, imageAlign, state = CheckBoxState.UnCheckedDisabled OrElse state = CheckBoxState.CheckedDisabled OrElse state = CheckBoxState.MixedDisabled)
            If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
                flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
                       ThemeXP.DrawTextFlags.SINGLE_LINE Or _
                       ThemeXP.DrawTextFlags.WORD_ELLIPSIS
                b = Me.DrawThemeText(themeh, ThemeXP.BP_PARTS.BP_CHECKBOX, state, g, textBounds, text, font, flag, Nothing, False)
            End If
        End If
        If b = True Then
            If focus = True Then
                System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, textBounds)
            End If
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeCheckBox")
        End If
    End Sub
    ''' <summary>
    ''' Classic fallback. The checked states add the Checked flag. The mixed states do not add it;
    ''' they get a filled square drawn over the empty box instead.
    ''' </summary>
    Public Sub DrawClassicCheckBox(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, Optional ByVal focus As Boolean = False, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim disabled As Boolean
        Dim classicState As System.Windows.Forms.ButtonState
        Select Case state
            Case CheckBoxState.UnCheckedPressed, CheckBoxState.CheckedPressed, CheckBoxState.MixedPressed
                classicState = System.Windows.Forms.ButtonState.Pushed
            Case CheckBoxState.UnCheckedDisabled, CheckBoxState.CheckedDisabled, CheckBoxState.MixedDisabled
                classicState = System.Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = System.Windows.Forms.ButtonState.Normal
        End Select
        Select Case state
            Case CheckBoxState.CheckedNormal, CheckBoxState.CheckedHot, CheckBoxState.CheckedPressed, CheckBoxState.CheckedDisabled
                classicState = classicState Or System.Windows.Forms.ButtonState.Checked
        End Select
        Dim textColor As Color
        Dim textBounds As Rectangle
        System.Windows.Forms.ControlPaint.DrawCheckBox(g, New Rectangle(bounds.Left, bounds.Top, 13, bounds.Height), classicState)
        Select Case state
            Case CheckBoxState.MixedDisabled
                ' Example: a bounds height of 20 gives (20 - 13) \ 2 = 3, so the 7x7 square starts
                ' 3 + 3 = 6 pixels below the top and 3 pixels from the left, which centers it in
                ' the 13-pixel box. Integer division keeps it on whole pixels. The disabled mixed
                ' state uses the gray text color.
                g.FillRectangle(New SolidBrush(SystemColors.GrayText), New Rectangle(bounds.Left + 3, bounds.Top + (bounds.Height - 13) \ 2 + 3, 7, 7))
            Case CheckBoxState.MixedNormal, CheckBoxState.MixedHot, CheckBoxState.MixedPressed
                g.FillRectangle(New SolidBrush(SystemColors.ControlText), New Rectangle(bounds.Left + 3, bounds.Top + (bounds.Height - 13) \ 2 + 3, 7, 7))
        End Select
        textBounds = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        disabled = (state = CheckBoxState.UnCheckedDisabled OrElse state = CheckBoxState.CheckedDisabled OrElse state = CheckBoxState.MixedDisabled)
        Me.DrawImage(g, textBounds, image, imageAlign, disabled)
        textColor = SystemColors.ControlText
        If disabled = True Then
            textColor = SystemColors.ControlLight
        End If
        Me.DrawText(g, textBounds, text, textColor, font, textAlign, disabled)
        If focus = True Then
            System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, textBounds)
        End If
    End Sub
#End Region

#Region "GroupBox"
    Public Sub DrawGroupBox(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal targetcontrol As Control, Optional ByVal state As GroupBoxState = GroupBoxState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        ' Same theme-then-classic pattern. The target control supplies the background shown behind
        ' the caption.
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeGroupBox(g, bounds, targetcontrol, state, text, font)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicGroupBox(g, bounds, state, text, font)
        End If
    End Sub
    ''' <summary>
    ''' Measures the caption, moves the frame down by half the caption height so that the frame line
    ''' runs through the caption, paints the group box part, then clears the caption area and draws
    ''' the caption text on it. It throws when a step fails.
    ''' </summary>
    Public Sub DrawThemeGroupBox(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal targetcontrol As Control, Optional ByVal state As GroupBoxState = GroupBoxState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        Dim b As Boolean = False
        Dim halfHeight As Integer
        Dim frameBounds As Rectangle
        Dim textSize As Size
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        Dim textBounds As Rectangle
        Dim flag As Integer
        If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
            textSize = g.MeasureString(text, font).ToSize()
        End If
        ' Example: a caption height of 15 gives 7.5, which CInt rounds half to even to 8. Without
        ' a caption, textSize stays empty and the frame starts at the top.
        halfHeight = CInt(textSize.Height / 2)
        frameBounds = New Rectangle(bounds.Left, bounds.Top + halfHeight, bounds.Width, bounds.Height - halfHeight)
        If Me.ThemeSupported Then
            b = Me.DrawThemeParts(themeh, ThemeXP.BP_PARTS.BP_GROUPBOX, state, g, frameBounds, Nothing, False)
        End If
        If b = True Then
            ' The caption area starts 7 pixels in and is 1 pixel larger than the measured text,
            ' capped so that it does not run past the right edge. With no caption it is only 1x1
            ' pixel.
            textBounds = New Rectangle(bounds.Left + 7, bounds.Top, textSize.Width + 1, textSize.Height + 1)
            If textBounds.Width > bounds.Width - 7 Then
                textBounds.Width = bounds.Width - 7
            End If
            ' The caption area is cleared so that the frame line does not show through the text. A
            ' transparent back color asks the parent to paint that area; any other color fills it
            ' directly.
            If targetcontrol.BackColor.Equals(Color.Transparent) Then
                b = Me.DrawThemeParentBackground(targetcontrol.Handle, g, textBounds)
            Else
                g.FillRectangle(New SolidBrush(targetcontrol.BackColor), textBounds)
            End If
            If b = True AndAlso text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
                ' The text is shifted 2 pixels right of the cleared area's left edge; the same
                ' shift is used in DrawClassicGroupBox.
                textBounds.Offset(2, 0)
                flag = ThemeXP.DrawTextFlags.LEFT Or _
                       ThemeXP.DrawTextFlags.VCENTER Or _
                       ThemeXP.DrawTextFlags.SINGLE_LINE Or _
                       ThemeXP.DrawTextFlags.WORD_ELLIPSIS
                b = Me.DrawThemeText(themeh, ThemeXP.BP_PARTS.BP_GROUPBOX, state, g, textBounds, text, font, flag, Nothing, False)
            End If
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeGroupBox")
        End If
    End Sub
    ''' <summary>
    ''' Classic fallback. It uses the same caption measuring and placement as the theme path, clips
    ''' the caption out of the frame, draws an etched double rectangle, then draws the caption,
    ''' embossed when disabled. The caller's clip is restored at the end.
    ''' </summary>
    Public Sub DrawClassicGroupBox(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As GroupBoxState = GroupBoxState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        Dim reg As Region, oreg As Region
        Dim shadowWidth As Integer, halfHeight As Integer
        Dim frameBounds As Rectangle, textBounds As Rectangle
        Dim textSize As Size
        If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
            textSize = g.MeasureString(text, font).ToSize()
        End If
        halfHeight = CInt(textSize.Height / 2)
        frameBounds = New Rectangle(bounds.Left, bounds.Top + halfHeight, bounds.Width, bounds.Height - halfHeight)
        textBounds = New Rectangle(bounds.Left + 7, bounds.Top, textSize.Width + 1, textSize.Height + 1)
        If textBounds.Width > bounds.Width - 7 Then
            textBounds.Width = bounds.Width - 7
        End If
        oreg = g.Clip
        reg = New Region(frameBounds)
        shadowWidth = 2
        frameBounds = New Rectangle(bounds.Left, bounds.Top + halfHeight, bounds.Width - shadowWidth, bounds.Height - halfHeight - shadowWidth)
        ' The XOR removes the part of the caption rectangle that overlaps the frame area from the
        ' clip, which is where the top frame line would cross the caption.
        reg.Xor(textBounds)
        g.Clip = reg
        ' The etched look: a light rectangle drawn 1 pixel down and right, then a dark one at the
        ' original spot. shadowWidth shrinks the frame by 2 pixels so that the shifted copy stays
        ' inside bounds.
        frameBounds.Offset(1, 1)
        g.DrawRectangle(New Pen(SystemColors.ControlLightLight), frameBounds)
        frameBounds.Offset(-1, -1)
        g.DrawRectangle(New Pen(SystemColors.ControlDark), frameBounds)
        ' From here on, drawing is clipped to the caption area only.
        g.Clip = New Region(textBounds)
        textBounds.Offset(2, 0)
        Dim sf As StringFormat
        Dim textColor As Color = SystemColors.ControlText
        If state = GroupBoxState.Disabled Then
            textColor = SystemColors.GrayText
        End If
        sf = New StringFormat(StringFormatFlags.NoWrap)
        sf.Trimming = StringTrimming.EllipsisCharacter
        sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        If state = GroupBoxState.Disabled Then
            ' A disabled caption is first drawn in the highlight color 1 pixel down and right,
            ' then in gray on top, giving an embossed look.
            g.DrawString(text, font, New SolidBrush(SystemColors.ControlLightLight), New RectangleF(textBounds.X + 1, textBounds.Y + 1, textBounds.Width, textBounds.Height), sf)
        End If
        g.DrawString(text, font, New SolidBrush(textColor), New RectangleF(textBounds.X, textBounds.Y, textBounds.Width, textBounds.Height), sf)
        g.Clip = oreg
    End Sub
#End Region

#Region "HeaderItem"
    Public Sub DrawHeaderItem(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As HeaderItemState = HeaderItemState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        ' Same theme-then-classic pattern, for one column header item with an optional sort arrow.
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeHeaderItem(g, bounds, state, text, font, textAlign, image, imageAlign, SortArrow)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicHeaderItem(g, bounds, state, text, font, textAlign, image, imageAlign, SortArrow)
        End If
    End Sub
    ''' <summary>
    ''' Paints the header item part, then draws the image and text in its content rectangle. The
    ''' text is measured so that the sort arrow can sit just after it. The arrow is drawn only when
    ''' there is text and a font. The method throws when a step fails.
    ''' </summary>
    Public Sub DrawThemeHeaderItem(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As HeaderItemState = HeaderItemState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        Dim b As Boolean = False
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Header)
        If Me.ThemeSupported Then
            b = Me.DrawThemeParts(themeh, ThemeXP.HP_PARTS.HP_HEADERITEM, state, g, bounds, contentsBounds, True)
        End If
        Dim flag As Integer
        Dim measureBounds As Rectangle
        If b = True Then
            ' A state value of 4 is treated as disabled for the image.
            Me.DrawImage(g, contentsBounds, image, imageAlign, state = 4)
            If text Is Nothing = False AndAlso text.Equals("") = False AndAlso font Is Nothing = False Then
                flag = ContentAlignmentToDrawTextFlags(textAlign) Or _
                       ThemeXP.DrawTextFlags.SINGLE_LINE Or _
                       ThemeXP.DrawTextFlags.WORD_ELLIPSIS
                b = Me.DrawThemeText(themeh, ThemeXP.HP_PARTS.HP_HEADERITEM, state, g, contentsBounds, text, font, flag, measureBounds, True)
                ' Example: a bounds width of 100 and a measured text rectangle at x 5, width 40
                ' give an arrow area starting at x 45 and 100 - 40 - 7 = 53 pixels wide. The arrow
                ' is then drawn 8 pixels into that area.
                Me.DrawHeaderSortArrow(g, New Rectangle(measureBounds.Right, measureBounds.Top, bounds.Width - measureBounds.Width - 7, bounds.Height), SortArrow, True)
            End If
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeHeaderItem")
        End If
    End Sub
    ''' <summary>
    ''' Classic fallback. Pressed draws a pushed button and adds dark lines on the bottom and right
    ''' edges. Contents are inset by 4 pixels on the left and 2 pixels on the other sides, and only
    ''' when both sides exceed 4.
    ''' </summary>
    Public Sub DrawClassicHeaderItem(ByVal g As Graphics, ByVal bounds As Rectangle, Optional ByVal state As HeaderItemState = HeaderItemState.Normal, Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal image As Bitmap = Nothing, Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        If state = HeaderItemState.Pressed Then
            System.Windows.Forms.ControlPaint.DrawButton(g, bounds, System.Windows.Forms.ButtonState.Pushed)
            Dim darkPen As New Pen(SystemColors.ControlDark)
            g.DrawLine(darkPen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
            g.DrawLine(darkPen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1)
        Else
            System.Windows.Forms.ControlPaint.DrawButton(g, bounds, System.Windows.Forms.ButtonState.Normal)
        End If
        If bounds.Width > 4 AndAlso bounds.Height > 4 Then
            Dim disabled As Boolean = (state = 4)
            Dim textColor As Color
            Dim contentsBounds As New Rectangle(bounds.X + 4, bounds.Y + 2, bounds.Width - 6, bounds.Height - 4)
            Me.DrawImage(g, contentsBounds, image, imageAlign, disabled)
            textColor = SystemColors.ControlText
            If disabled = True Then
                textColor = SystemColors.ControlLight
            End If
            Me.DrawText(g, contentsBounds, text, textColor, font, textAlign, disabled)
            If SortArrow <> HeaderSortArrow.None Then
                Dim arrowBounds As Rectangle
                Dim textSize As SizeF
                ' The text is measured with the contents size as its layout limit, so the arrow
                ' follows the text as GDI+ would lay it out; the area left for it is reduced by 2
                ' more pixels.
                textSize = g.MeasureString(text, font, New SizeF(contentsBounds.Width, contentsBounds.Height))
                arrowBounds = New Rectangle(CInt(contentsBounds.Left + textSize.Width), contentsBounds.Top, CInt(contentsBounds.Width - textSize.Width - 2), contentsBounds.Height)
                Me.DrawHeaderSortArrow(g, arrowBounds, SortArrow, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws a 7x7 triangle 8 pixels in from the left of bounds and vertically centered, clipped to
    ''' bounds, with dark and light edges for a 3D look. HeaderSortArrow.None returns before the
    ''' clip is touched.
    ''' </summary>
    Public Sub DrawHeaderSortArrow(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal SortArrow As HeaderSortArrow, Optional ByVal HighQuality As Boolean = False)
        If SortArrow = HeaderSortArrow.None Then
            Exit Sub
        End If
        Dim arrowLocation As Point
        Dim oreg As Region
        Dim arrowSize As New Size(7, 7)
        oreg = g.Clip
        Dim upPen As Pen, downPen As Pen
        bounds.Size = New Size(bounds.Width, bounds.Height)
        g.Clip = New Region(bounds)
        ' Example: a bounds height of 20 gives (20 - 7) \ 2 = 6, so the arrow's top is 6 pixels
        ' down.
        arrowLocation = New Point(bounds.Left + 8, bounds.Top + (bounds.Height - arrowSize.Height) \ 2)
        Select Case SortArrow
            Case HeaderSortArrow.SortedUp
                If HighQuality = True Then
                    g.SmoothingMode = SmoothingMode.AntiAlias
                End If
                upPen = New Pen(SystemColors.ControlDark)
                ' The up arrow's apex is at X + 3.5 rounded by CInt half to even, so it lands on X
                ' + 4 when X is even and on X + 3 when X is odd. The dark left side is drawn
                ' first, then the light base and right side.
                g.DrawLine(upPen, CInt(arrowLocation.X + arrowSize.Width / 2), arrowLocation.Y, arrowLocation.X, arrowLocation.Y + arrowSize.Height)
                upPen = New Pen(SystemColors.ControlLightLight)
                g.DrawLine(upPen, arrowLocation.X, arrowLocation.Y + arrowSize.Height, arrowLocation.X + arrowSize.Width, arrowLocation.Y + arrowSize.Height)
                g.DrawLine(upPen, CInt(arrowLocation.X + arrowSize.Width / 2), arrowLocation.Y, arrowLocation.X + arrowSize.Height, arrowLocation.Y + arrowSize.Height)
            Case HeaderSortArrow.SortedDown
                If HighQuality = True Then
                    g.SmoothingMode = SmoothingMode.AntiAlias
                End If
                downPen = New Pen(SystemColors.ControlDark)
                ' The down arrow is drawn with a dark top edge and left side and a light right
                ' side, meeting at the bottom apex.
                g.DrawLine(downPen, arrowLocation.X, arrowLocation.Y, arrowLocation.X + arrowSize.Width, arrowLocation.Y)
                g.DrawLine(downPen, arrowLocation.X, arrowLocation.Y, CInt(arrowLocation.X + arrowSize.Width / 2), arrowLocation.Y + arrowSize.Height)
                downPen = New Pen(SystemColors.ControlLightLight)
                g.DrawLine(downPen, CInt(arrowLocation.X + arrowSize.Width / 2), arrowLocation.Y + arrowSize.Height, arrowLocation.X + arrowSize.Width, arrowLocation.Y)
        End Select
        ' The caller's clip is restored.
        g.Clip = oreg
    End Sub
#End Region

#Region "TreeviewGlyph"
    Public Sub DrawTreeviewGlyph(ByVal g As Graphics, ByVal location As Point, Optional ByVal opened As Boolean = False)
        ' Same theme-then-classic pattern, for the expand/collapse glyph drawn at location.
        Dim b As Boolean = False
        If Me.ThemeSupported Then
            Try
                Me.DrawThemeTreeviewGlyph(g, location, opened)
                b = True
            Catch ex As Exception
                b = False
            End Try
        End If
        If b = False Then
            Me.DrawClassicTreeviewGlyph(g, location, opened)
        End If
    End Sub
    ''' <summary>
    ''' Draws the tree view glyph part in its closed or opened state, at a size taken from
    ''' GetTreeviewGlyph. It throws if the part cannot be drawn.
    ''' </summary>
    Public Sub DrawThemeTreeviewGlyph(ByVal g As Graphics, ByVal location As Point, Optional ByVal opened As Boolean = False)
        Dim b As Boolean = False
        Dim glyphBounds As Rectangle
        Dim glyphState As ThemeXP.UxThemeGLYPHStates
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Treeview)
        glyphState = ThemeXP.UxThemeGLYPHStates.GLPS_CLOSED
        If opened = True Then
            glyphState = ThemeXP.UxThemeGLYPHStates.GLPS_OPENED
        End If
        ' GetTreeviewGlyph can itself fall back to the classic 9x9 size, so the theme glyph may be
        ' drawn into that size.
        glyphBounds = New Rectangle(location, Me.GetTreeviewGlyph(g))
        If Me.ThemeSupported Then
            b = Me.DrawThemeParts(themeh, ThemeXP.UXGLYPHPARTS.TVP_GLYPH, glyphState, g, glyphBounds, Nothing, False)
        End If
        If b = False Then
            Throw New Exception("Faild DrawThemeTreevieGlyph")
        End If
    End Sub
    ''' <summary>
    ''' Classic glyph. Example at (10, 10): a white 9x9 fill, an outline from 10 to 18 (an 8x8
    ''' DrawRectangle covers 9 pixels), a minus from (12, 14) to (16, 14), and, when closed, a
    ''' vertical stroke from (14, 12) to (14, 16) that makes it a plus.
    ''' </summary>
    Public Sub DrawClassicTreeviewGlyph(ByVal g As Graphics, ByVal location As Point, Optional ByVal opened As Boolean = False)
        Dim blackPen As New Pen(Color.Black)
        g.FillRectangle(New SolidBrush(Color.White), New Rectangle(location, New Size(9, 9)))
        g.DrawRectangle(blackPen, New Rectangle(location, New Size(8, 8)))
        g.DrawLine(blackPen, location.X + 2, location.Y + 4, location.X + 2 + 4, location.Y + 4)
        If opened = False Then
            g.DrawLine(blackPen, location.X + 4, location.Y + 2, location.X + 4, location.Y + 2 + 4)
        End If
    End Sub
    ''' <summary>
    ''' Returns the theme glyph size when it can be read, and 9x9 otherwise, so callers can lay out
    ''' rows before drawing. Exceptions from the theme query are swallowed here.
    ''' </summary>
    Public Function GetTreeviewGlyph(ByVal g As Graphics) As Size
        If Me.ThemeSupported Then
            Try
                Return Me.GetThemeTreeviewGlyph(g)
            Catch ex As Exception
            End Try
        End If
        Return Me.GetClassicTreeviewGlyph()
    End Function
    ''' <summary>
    ''' Always asks for the closed state's size; the opened glyph is drawn at that same size.
    ''' </summary>
    Public Function GetThemeTreeviewGlyph(ByVal g As Graphics) As Size
        Dim glyphSize As Size
        Dim glyphState As ThemeXP.UxThemeGLYPHStates
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Treeview)
        glyphState = ThemeXP.UxThemeGLYPHStates.GLPS_CLOSED
        If Me.GetThemePartsTrueSize(themeh, ThemeXP.UXGLYPHPARTS.TVP_GLYPH, glyphState, g, glyphSize) = False Then
            Throw New Exception("Faild GetThemeTreeviewGlyph")
        End If
        Return glyphSize
    End Function
    Public Function GetClassicTreeviewGlyph() As Size
        Dim glyphSize As New Size(9, 9)
        Return glyphSize
    End Function
#End Region

    ''' <summary>
    ''' This enum hides System.Windows.Forms.ButtonState inside the class, which is why the classic
    ''' methods spell out the WinForms type in full. Its values are passed unchanged as the theme
    ''' state argument.
    ''' </summary>
    Public Enum ButtonState As Integer
        Normal = 1
        Hot = 2
        Pressed = 3
        Disabled = 4
        Defaulted = 5
    End Enum

    ''' <summary>
    ''' Three groups of four states (unchecked, checked, mixed), each Normal, Hot, Pressed and
    ''' Disabled. The classic code's Select Case groups rely on this layout, and the values go
    ''' unchanged to the theme calls.
    ''' </summary>
    Public Enum CheckBoxState As Integer
        UnCheckedNormal = 1
        UnCheckedHot = 2
        UnCheckedPressed = 3
        UnCheckedDisabled = 4
        CheckedNormal = 5
        CheckedHot = 6
        CheckedPressed = 7
        CheckedDisabled = 8
        MixedNormal = 9
        MixedHot = 10
        MixedPressed = 11
        MixedDisabled = 12
    End Enum

    ''' <summary>
    ''' Passed unchanged as the theme state for the group box part; Disabled also selects the
    ''' embossed gray caption in the classic path.
    ''' </summary>
    Public Enum GroupBoxState As Integer
        Normal = 1
        Disabled = 2
    End Enum

    ''' <summary>
    ''' Passed unchanged as the theme state for the header item; only Pressed changes the classic
    ''' drawing.
    ''' </summary>
    Public Enum HeaderItemState As Integer
        Normal = 1
        Hot = 2
        Pressed = 3
    End Enum

    ''' <summary>
    ''' None must stay 0; DrawHeaderSortArrow and DrawClassicHeaderItem test for it to skip the
    ''' arrow.
    ''' </summary>
    Public Enum HeaderSortArrow As Integer
        None = 0
        SortedUp = 1
        SortedDown = 2
    End Enum

    ''' <summary>
    ''' Two groups of four states (unchecked, checked), passed unchanged as the theme state for the
    ''' radio button part; the classic mapping relies on this grouping.
    ''' </summary>
    Public Enum RadioButtonState As Integer
        UnCheckedNormal = 1
        UnCheckedHot = 2
        UnCheckedPressed = 3
        UnCheckedDisabled = 4
        CheckedNormal = 5
        CheckedHot = 6
        CheckedPressed = 7
        CheckedDisabled = 8
    End Enum
End Class
End Namespace
