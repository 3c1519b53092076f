' Draws Windows Forms control visuals (push buttons, radio buttons, check boxes, group boxes,
' header items with sort arrows, and tree-view expand glyphs). It uses visual-style theme calls
' through ThemeXP where it can, and ControlPaint and GDI+ drawing otherwise. Each public DrawX
' method tries its DrawThemeX counterpart inside a Try and falls back to DrawClassicX when theming
' is unsupported or the themed path throws; the themed paths throw on purpose whenever a theme
' call reports failure. Theme handles are opened lazily per ThemePartsClass, cached in
' colThemeHandle and reused until ReleaseAllThemeHandle closes them, which WndProc does on message
' &H31A before raising ThemeChanged. Every low-level theme call borrows an HDC from the Graphics
' and returns it in a Finally, so GDI+ drawing such as images and focus rectangles happens only
' between those calls.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' DefaultEvent makes ThemeChanged the event the designer wires up by default; ToolboxBitmap names
''' the toolbox icon resource looked up beside this type.
''' </summary>
<DefaultEvent("ThemeChanged"), _
 ToolboxBitmap(GetType(ThemeControlPaint), "ThemeControlPaint.bmp")>
Public Class ThemeControlPaint

    ''' <summary>
    ''' Theme class groups that GetThemeHandle can open. Window is 0 and the rest number upward from
    ''' 1.
    ''' </summary>
    Public Enum ThemePartsClass As Integer
        Window = 0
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

    ''' <summary>
    ''' Raised from WndProc after the cached handles are closed and support is re-read, so a handler
    ''' that repaints opens fresh handles.
    ''' </summary>
    Public Event ThemeChanged(ByRef sender As Object)

    ''' <summary>
    ''' Cache of ThemeHandle objects keyed by ThemePartsClass, filled lazily by GetThemeHandle.
    ''' ReleaseAllThemeHandle sets it to Nothing, so readers should go through GetThemeHandle, which
    ''' recreates it.
    ''' </summary>
    Protected colThemeHandle As Hashtable = New Hashtable
    ''' <summary>
    ''' Returns the cached ThemeHandle for a parts class, creating an unopened one on first request;
    ''' opening happens later in InitializeThemeParts. Because the same object is returned each
    ''' time, an Open on it is seen by every later caller. Overridable so a derived class can supply
    ''' its own handles.
    ''' </summary>
    Protected Overridable Function GetThemeHandle(partsclass As ThemePartsClass) As ThemeHandle
        ' Needed after ReleaseAllThemeHandle, which leaves the field Nothing.
        If colThemeHandle Is Nothing Then
            colThemeHandle = New Hashtable
        End If

        If Not colThemeHandle.ContainsKey(partsclass) Then
            ' Each case creates a handle whose class name is spelled exactly like the enum member,
            ' and adds it under that member as key.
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
                ' Reached only for values outside the enum, such as CType(99, ThemePartsClass).
                ' The exception propagates to the caller; the DrawX fallbacks catch it and draw
                ' the classic version.
                Case Else
                    Throw New ApplicationException("This theme parts is not supported.")
            End Select
        End If

        ' Hashtable returns Object, so this line relies on implicit narrowing being allowed
        ' (Option Strict Off).
        Return colThemeHandle(partsclass)
    End Function

    ''' <summary>
    ''' Holds one theme class name and its native handle, where IntPtr.Zero means not open. Open and
    ''' Release move between those two states and may each be called repeatedly.
    ''' </summary>
    Protected Class ThemeHandle
        Public Handle As IntPtr
        Public PartsClassName As String

        Public Sub New(ByVal PartsClass As String)
            MyBase.New()
            PartsClassName = PartsClass
        End Sub

        ''' <summary>
        ''' Closes only an open handle and resets it to zero so a later Open reopens it; a second
        ''' call does nothing.
        ''' </summary>
        Public Sub Release()
            If Not Handle.Equals(IntPtr.Zero) Then
                ThemeXP.CloseThemeData(Handle)
                Handle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' Opens on first call and reports whether a handle was obtained; if already open it
        ''' returns True without any call. A failed open leaves Handle at zero, so the next call
        ''' tries again.
        ''' </summary>
        Public Function Open() As Boolean
            If Handle.Equals(IntPtr.Zero) Then
                ' The current Handle, which is zero here, is passed as the first argument together
                ' with the stored class name.
                Handle = ThemeXP.OpenThemeData(Handle, PartsClassName)
                If Handle.Equals(IntPtr.Zero) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End Function
    End Class

    ''' <summary>
    ''' Theme support is determined once here and again after each &amp;H31A message in WndProc.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeThemeSupported()
    End Sub

    ''' <summary>
    ''' Cleared until the next &amp;H31A message if opening any theme part throws; see
    ''' InitializeThemeParts.
    ''' </summary>
    Private blnThemeSupported As Boolean
    Public ReadOnly Property ThemeSupported() As Boolean
        Get
            Return blnThemeSupported
        End Get
    End Property

    ''' <summary>
    ''' Any exception from ThemeXP.IsSupported is treated as unsupported rather than propagated.
    ''' </summary>
    Protected Overridable Sub InitializeThemeSupported()
        Try
            blnThemeSupported = ThemeXP.IsSupported
        Catch ex As Exception
            blnThemeSupported = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the handle if theming is supported and returns False without touching it otherwise. An
    ''' exception from Open also switches theming off for the whole instance, so later DrawX calls
    ''' go straight to the classic path. Open changes the shared cached object itself, so the cache
    ''' keeps the opened handle.
    ''' </summary>
    Protected Function InitializeThemeParts(ByRef themeh As ThemeHandle) As Boolean
        Dim ret As Boolean = False
        If blnThemeSupported Then
            Try
                ret = themeh.Open
            Catch ex As Exception
                ret = False
                blnThemeSupported = False
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Closes every cached handle, swallowing individual failures so one bad handle does not stop
    ''' the rest, then drops the cache; the next GetThemeHandle starts an empty one.
    ''' </summary>
    Public Sub ReleaseAllThemeHandle()
        If colThemeHandle IsNot Nothing Then
            Dim enmThemeHandle As IDictionaryEnumerator
            enmThemeHandle = colThemeHandle.GetEnumerator
            While enmThemeHandle.MoveNext
                Try
                    CType(enmThemeHandle.Value, ThemeHandle).Release()
                Catch ex As Exception
                End Try
            End While
            colThemeHandle = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The base class processes the message first, and only &amp;H31A then triggers the reset. The
    ''' order matters: handles are released before support is re-read and before handlers run.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If &H31A = m.Msg Then
            ReleaseAllThemeHandle()
            InitializeThemeSupported()
            RaiseEvent ThemeChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' Asks the theme layer to paint the background of hwnd's parent into bounds on g. Returns
    ''' False without any call when theming is unsupported, and also when the call returns a nonzero
    ''' result or anything throws.
    ''' </summary>
    Public Function DrawThemeParentBackground(ByVal hwnd As IntPtr, ByVal g As Graphics, ByVal bounds As Rectangle) As Boolean
        Dim bHDC As IntPtr
        Dim ret As Boolean = False
        ret = ThemeSupported
        If ret Then
            Try
                ' While the HDC is held the Graphics should not be used for GDI+ drawing; the
                ' Finally releases it on every path.
                bHDC = g.GetHdc
                Dim hresult As Integer
                hresult = ThemeXP.DrawThemeParentBackground(hwnd, bHDC, RectangleToRECT(bounds))
                If hresult <> 0 Then
                    ret = False
                End If
            Catch ex As Exception
                ret = False
            Finally
                Try
                    g.ReleaseHdc(bHDC)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Core part drawing used by every themed path. It opens the handle if needed and paints part
    ''' and state into bounds, passing bounds as the clip rectangle too. When checkContentsBounds is
    ''' set, it then asks for the part's inner content rectangle. A nonzero result or an exception
    ''' yields False. contentsBounds is written only when the content query runs.
    ''' </summary>
    Protected Function DrawThemeParts(ByRef themeh As ThemeHandle, _
                                      ByVal parts As Integer, _
                                      ByVal state As Integer, _
                                      ByVal g As Graphics, _
                                      ByVal bounds As Rectangle, _
                                      ByRef contentsBounds As Rectangle, _
                                      Optional ByVal checkContentsBounds As Boolean = False) As Boolean
        Dim ret As Boolean = False
        ret = InitializeThemeParts(themeh)
        If ret Then
            Dim bHDC As IntPtr, hresult As Integer
            Dim ttbounds As ThemeXP.RECT
            Try
                bHDC = g.GetHdc
                hresult = ThemeXP.DrawThemeBackground(themeh.Handle, _
                                                    bHDC, _
                                                    parts, _
                                                    state, _
                                                    RectangleToRECT(bounds), _
                                                    RectangleToRECT(bounds))
                If hresult <> 0 Then
                    ret = False
                    ' Exit Try still runs the Finally, so the HDC is released before False is
                    ' returned.
                    Exit Try
                End If
                If checkContentsBounds Then
                    hresult = ThemeXP.GetThemeBackgroundContentRect(themeh.Handle, _
                                                                  bHDC, _
                                                                  parts, _
                                                                  state, _
                                                                  RectangleToRECT(bounds), _
                                                                  ttbounds)
                    ' Converted before the result is checked, so on failure the caller receives
                    ' whatever the call left in ttbounds.
                    contentsBounds = RECTtoRectangle(ttbounds)
                    If hresult <> 0 Then
                        ret = False
                        Exit Try
                    End If
                End If
            Catch ex As Exception
                ret = False
            Finally
                Try
                    g.ReleaseHdc(bHDC)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Draws text for a part with theme text styling, after selecting a GDI copy of font into the
    ''' borrowed HDC. flag is passed through as DrawTextFlags. When checkMeasureBounds is set, the
    ''' text extent within bounds comes back in MeasureBounds. Returns False on any nonzero result
    ''' or exception.
    ''' </summary>
    Protected Function DrawThemeText(ByRef themeh As ThemeHandle, _
                                     ByVal parts As Integer, _
                                     ByVal state As Integer, _
                                     ByVal g As Graphics, _
                                     ByVal bounds As Rectangle, _
                                     ByVal text As String, _
                                     ByVal font As Font, _
                                     ByVal flag As Integer, _
                                     ByRef MeasureBounds As Rectangle, _
                                     Optional ByVal checkMeasureBounds As Boolean = False) As Boolean
        Dim ret As Boolean = False
        ret = InitializeThemeParts(themeh)
        If ret Then
            Dim bHDC As IntPtr, hresult As Integer
            Dim ttbounds As ThemeXP.RECT, hFont As IntPtr, hOrgFont As IntPtr
            Try
                bHDC = g.GetHdc
                ' ToHfont creates a new GDI font handle owned by this method. The inner Finally
                ' selects the original font back first and deletes hFont only after that, because
                ' a font still selected into a DC should not be deleted.
                hFont = font.ToHfont
                hOrgFont = ThemeXP.SelectObject(bHDC, hFont)
                Try
                    ' A length of -1 passes the whole string; flag sets alignment, single-line
                    ' layout and ellipsis.
                    hresult = ThemeXP.DrawThemeText(themeh.Handle, _
                                                  bHDC, _
                                                  parts, _
                                                  state, _
                                                  text, _
                                                  -1, _
                                                  flag, _
                                                  ThemeXP.DrawTextAdditionalFlags.NULL, _
                                                  RectangleToRECT(bounds))
                    If hresult <> 0 Then
                        ret = False
                        Exit Try
                    End If
                    If checkMeasureBounds Then
                        hresult = ThemeXP.GetThemeTextExtent(themeh.Handle, _
                                                           bHDC, _
                                                           parts, _
                                                           state, _
                                                           text, _
                                                           -1, _
                                                           flag, _
                                                           RectangleToRECT(bounds), _
                                                           ttbounds)
                        MeasureBounds = RECTtoRectangle(ttbounds)
                        If hresult <> 0 Then
                            ret = False
                            Exit Try
                        End If
                    End If
                Finally
                    ' Runs on Exit Try as well, so the DC always gets its original font back
                    ' before hFont is deleted.
                    ThemeXP.SelectObject(bHDC, hOrgFont)
                    ThemeXP.DeleteObject(hFont)
                End Try
            Catch ex As Exception
                ret = False
            Finally
                Try
                    g.ReleaseHdc(bHDC)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Reads the part's true size (TS_TRUE) for the given state, passing an empty RECT as the
    ''' bounds argument. partsSize is written only on success, so callers that ignore the return
    ''' value keep whatever size they had.
    ''' </summary>
    Protected Function GetThemePartsTrueSize(ByRef themeh As ThemeHandle, _
                                             ByVal parts As Integer, _
                                             ByVal state As Integer, _
                                             ByVal g As Graphics, _
                                             ByRef partsSize As Size) As Boolean
        Dim ret As Boolean = False
        ret = InitializeThemeParts(themeh)
        If ret Then
            Dim bHDC As IntPtr, hresult As Integer
            Dim ttSize As ThemeXP.SIZE
            Try
                bHDC = g.GetHdc
                hresult = ThemeXP.GetThemePartSize(themeh.Handle, _
                                                bHDC, _
                                                parts, _
                                                state, _
                                                New ThemeXP.RECT(), _
                                                ThemeXP.THEMESIZE.TS_TRUE, _
                                                ttSize)
                If hresult = 0 Then
                    partsSize = New Size(ttSize.Width, ttSize.Height)
                Else
                    ret = False
                End If
            Catch ex As Exception
                ret = False
            Finally
                Try
                    g.ReleaseHdc(bHDC)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Public part drawing without content bounds; the New Rectangle is a throwaway ByRef target.
    ''' </summary>
    Public Function DrawThemeParts(ByVal partsclass As ThemePartsClass, _
                                   ByVal parts As Integer, _
                                   ByVal state As Integer, _
                                   ByVal g As Graphics, _
                                   ByVal bounds As Rectangle) As Boolean
        Return DrawThemeParts(GetThemeHandle(partsclass), _
                              parts, _
                              state, _
                              g, _
                              bounds, _
                              New Rectangle, _
                              False)
    End Function

    ''' <summary>
    ''' Same as the overload above, but fills contentsBounds with the part's content rectangle by
    ''' passing True for checkContentsBounds.
    ''' </summary>
    Public Function DrawThemeParts(ByVal partsclass As ThemePartsClass, _
                                   ByVal parts As Integer, _
                                   ByVal state As Integer, _
                                   ByVal g As Graphics, _
                                   ByVal bounds As Rectangle, _
                                   ByRef contentsBounds As Rectangle) As Boolean
        Return DrawThemeParts(GetThemeHandle(partsclass), _
                              parts, _
                              state, _
                              g, _
                              bounds, _
                              contentsBounds, _
                              True)
    End Function

    ''' <summary>
    ''' Public text drawing that turns textAlign into DrawTextFlags, always single-line with word
    ''' ellipsis, and returns the measured extent in MeasureBounds. Example: MiddleLeft gives
    ''' DT_VCENTER Or DT_LEFT Or DT_SINGLELINE Or DT_WORD_ELLIPSIS.
    ''' </summary>
    Public Function DrawThemeText(ByVal partsclass As ThemePartsClass, _
                                  ByVal parts As Integer, _
                                  ByVal state As Integer, _
                                  ByVal g As Graphics, _
                                  ByVal bounds As Rectangle, _
                                  ByVal text As String, _
                                  ByVal font As Font, _
                                  ByVal textAlign As ContentAlignment, _
                                  ByRef MeasureBounds As Rectangle) As Boolean
        Dim flag As Integer
        flag = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
        Return DrawThemeText(GetThemeHandle(partsclass), _
                             parts, _
                             state, _
                             g, _
                             bounds, _
                             text, _
                             font, _
                             flag, _
                             MeasureBounds, _
                             True)
    End Function

    ''' <summary>
    ''' Builds the same flags as the measuring overload but skips the extent query.
    ''' </summary>
    Public Function DrawThemeText(ByVal partsclass As ThemePartsClass, _
                                  ByVal parts As Integer, _
                                  ByVal state As Integer, _
                                  ByVal g As Graphics, _
                                  ByVal bounds As Rectangle, _
                                  ByVal text As String, _
                                  ByVal font As Font, _
                                  ByVal textAlign As ContentAlignment) As Boolean
        Dim flag As Integer
        flag = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
        Return DrawThemeText(GetThemeHandle(partsclass), _
                             parts, _
                             state, _
                             g, _
                             bounds, _
                             text, _
                             font, _
                             flag, _
                             New Rectangle, _
                             False)
    End Function

    ''' <summary>
    ''' Public wrapper that resolves the cached handle for partsclass before reading the true size.
    ''' </summary>
    Public Function GetThemePartsTrueSize(ByVal partsclass As ThemePartsClass, _
                                          ByVal parts As Integer, _
                                          ByVal state As Integer, _
                                          ByVal g As Graphics, _
                                          ByRef partsSize As Size) As Boolean
        Return GetThemePartsTrueSize(GetThemeHandle(partsclass), _
                                          parts, _
                                          state, _
                                          g, _
                                          partsSize)
    End Function

    ''' <summary>
    ''' Positions a bitmap inside bounds by alignment and draws it clipped to bounds, grayed through
    ''' ControlPaint.DrawImageDisabled when gray is set. A Nothing image draws nothing. Drawing
    ''' errors are swallowed and the previous clip is always restored.
    ''' </summary>
    Public Overloads Sub DrawImage(ByVal g As Graphics, _
                                   ByVal bounds As Rectangle, _
                                   ByVal image As Bitmap, _
                                   Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                                   Optional ByVal gray As Boolean = False)
        If image IsNot Nothing Then
            Dim X As Integer, Y As Integer
            Dim curclip As Region = g.Clip
            Dim newclip As Region = New Region(bounds)
            Try
                Try
                    g.Clip = newclip
                    Select Case imageAlign
                        Case ContentAlignment.TopLeft, _
                                ContentAlignment.MiddleLeft, _
                                ContentAlignment.BottomLeft
                            X = bounds.Left
                        Case ContentAlignment.TopCenter, _
                                ContentAlignment.MiddleCenter, _
                                ContentAlignment.BottomCenter
                            ' The mixed Integer/Double result is rounded half to even when stored.
                            ' Example: Left 10, Width 50 and image 16 give 10 + 25 - 8 = 27; with
                            ' Width 51 it is 27.5, stored as 28.
                            X = bounds.Left + (bounds.Width / 2) - (image.Width / 2)
                        Case ContentAlignment.TopRight, _
                                ContentAlignment.MiddleRight, _
                                ContentAlignment.BottomRight
                            ' An image wider than bounds starts left of bounds.Left and is cut by
                            ' the clip.
                            X = bounds.Right - image.Width
                    End Select
                    Select Case imageAlign
                        Case ContentAlignment.TopLeft, _
                                ContentAlignment.TopCenter, _
                                ContentAlignment.TopRight
                            Y = bounds.Top
                        Case ContentAlignment.MiddleLeft, _
                                ContentAlignment.MiddleCenter, _
                                ContentAlignment.MiddleRight
                            ' Same rounding as for X. Example: Top 0, Height 21 and image 16 give
                            ' 10.5 - 8 = 2.5, stored as 2.
                            Y = bounds.Top + (bounds.Height / 2) - (image.Height / 2)
                        Case ContentAlignment.BottomLeft, _
                                ContentAlignment.BottomCenter, _
                                ContentAlignment.BottomRight
                            Y = bounds.Bottom - image.Height
                    End Select
                    If gray Then
                        ControlPaint.DrawImageDisabled(g, image, X, Y, Color.Transparent)
                    Else
                        g.DrawImage(image, New Point(X, Y))
                    End If
                Catch ex As Exception
                End Try
            Finally
                ' Restores the clip captured before drawing, even when a draw call threw.
                g.Clip = curclip
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws text in bounds with GDI+, using a StringFormat built from textAlign with ellipsis
    ''' trimming. Hotkey prefixes are shown, so "&amp;File" draws as File with F underlined. Disable
    ''' routes the text through ControlPaint.DrawStringDisabled. Empty text or a Nothing font draws
    ''' nothing.
    ''' </summary>
    Public Overloads Sub DrawText(ByVal g As Graphics, _
                                  ByVal bounds As Rectangle, _
                                  ByVal text As String, _
                                  ByVal forecolor As Color, _
                                  ByVal font As Font, _
                                  Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                                  Optional ByVal Disable As Boolean = False)
        If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
            Dim stringF As New StringFormat

            ' The horizontal part of the alignment maps to Alignment and the vertical part to
            ' LineAlignment. A value outside the nine alignments leaves both at their default
            ' Near.
            Select Case textAlign
                Case ContentAlignment.TopLeft, _
                        ContentAlignment.MiddleLeft, _
                        ContentAlignment.BottomLeft
                    stringF.Alignment = StringAlignment.Near
                Case ContentAlignment.TopCenter, _
                        ContentAlignment.MiddleCenter, _
                        ContentAlignment.BottomCenter
                    stringF.Alignment = StringAlignment.Center
                Case ContentAlignment.TopRight, _
                        ContentAlignment.MiddleRight, _
                        ContentAlignment.BottomRight
                    stringF.Alignment = StringAlignment.Far
            End Select

            Select Case textAlign
                Case ContentAlignment.TopLeft, _
                        ContentAlignment.TopCenter, _
                        ContentAlignment.TopRight
                    stringF.LineAlignment = StringAlignment.Near
                Case ContentAlignment.MiddleLeft, _
                        ContentAlignment.MiddleCenter, _
                        ContentAlignment.MiddleRight
                    stringF.LineAlignment = StringAlignment.Center
                Case ContentAlignment.BottomLeft, _
                        ContentAlignment.BottomCenter, _
                        ContentAlignment.BottomRight
                    stringF.LineAlignment = StringAlignment.Far
            End Select

            With stringF
                .Trimming = StringTrimming.EllipsisCharacter
                .HotkeyPrefix = HotkeyPrefix.Show
            End With

            If Disable Then
                ControlPaint.DrawStringDisabled(g, _
                                                text, _
                                                font, _
                                                forecolor, _
                                                New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), _
                                                stringF)
            Else
                g.DrawString(text, _
                             font, _
                             New SolidBrush(forecolor), _
                             New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), _
                             stringF)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts an edge-based Rectangle into ThemeXP.RECT by filling the implicit return variable.
    ''' Example: Rectangle(10, 20, 30, 40) becomes Left 10, Top 20, Right 40, Bottom 60.
    ''' </summary>
    Protected Shared Function RectangleToRECT(ByVal value As Rectangle) As ThemeXP.RECT
        RectangleToRECT.Left = value.Left
        RectangleToRECT.Top = value.Top
        RectangleToRECT.Right = value.Right
        RectangleToRECT.Bottom = value.Bottom
    End Function

    ''' <summary>
    ''' Inverse of RectangleToRECT: a RECT of 10, 20, 40, 60 gives Rectangle(10, 20, 30, 40). Width
    ''' and Height turn negative if Right or Bottom is less than Left or Top.
    ''' </summary>
    Protected Shared Function RECTtoRectangle(ByVal value As ThemeXP.RECT) As Rectangle
        RECTtoRectangle = New Rectangle
        RECTtoRectangle.Location = New Point(value.Left, value.Top)
        RECTtoRectangle.Width = value.Right - value.Left
        RECTtoRectangle.Height = value.Bottom - value.Top
    End Function

    ''' <summary>
    ''' ORs one vertical and one horizontal flag taken from a ContentAlignment; for example,
    ''' BottomCenter yields DT_BOTTOM Or DT_CENTER. A value outside the nine alignments contributes
    ''' nothing and returns 0.
    ''' </summary>
    Protected Shared Function ContentAlignmentToDrawTextFlags(ByVal textAlign As ContentAlignment) As Integer
        Dim txtFlg As Integer = 0
        Select Case textAlign
            Case ContentAlignment.TopLeft, _
                    ContentAlignment.TopCenter, _
                    ContentAlignment.TopRight
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_TOP
            Case ContentAlignment.MiddleLeft, _
                    ContentAlignment.MiddleCenter, _
                    ContentAlignment.MiddleRight
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_VCENTER
            Case ContentAlignment.BottomLeft, _
                    ContentAlignment.BottomCenter, _
                    ContentAlignment.BottomRight
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_BOTTOM
        End Select
        Select Case textAlign
            Case ContentAlignment.TopLeft, _
                    ContentAlignment.MiddleLeft, _
                    ContentAlignment.BottomLeft
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_LEFT
            Case ContentAlignment.TopCenter, _
                    ContentAlignment.MiddleCenter, _
                    ContentAlignment.BottomCenter
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_CENTER
            Case ContentAlignment.TopRight, _
                    ContentAlignment.MiddleRight, _
                    ContentAlignment.BottomRight
                txtFlg = txtFlg Or ThemeXP.DrawTextFlags.DT_RIGHT
        End Select
        Return txtFlg
    End Function

    ''' <summary>
    ''' Button states, passed unchanged as the theme state number for BP_PUSHBUTTON. The name hides
    ''' Windows.Forms.ButtonState inside this class, which is why the classic methods qualify the
    ''' framework type in full.
    ''' </summary>
    Public Enum ButtonState As Integer
        Normal = 1
        Hot = 2
        Pressed = 3
        Disabled = 4
        Defaulted = 5
    End Enum

    ''' <summary>
    ''' Public push-button entry. The themed path is tried when supported, and any exception from
    ''' it, including the one it throws on failure, falls back to DrawClassicButton with the same
    ''' arguments. Partial themed output may already be on g when the classic version draws over it.
    ''' </summary>
    Public Sub DrawButton(ByVal g As Graphics, _
                          ByVal bounds As Rectangle, _
                          Optional ByVal state As ButtonState = ButtonState.Normal, _
                          Optional ByVal focus As Boolean = False, _
                          Optional ByVal text As String = Nothing, _
                          Optional ByVal font As Font = Nothing, _
                          Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                          Optional ByVal image As Bitmap = Nothing, _
                          Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Themed push button. It draws the BP_PUSHBUTTON background and reads its content rectangle,
    ''' then draws the image and theme text inside that rectangle, then the focus rectangle. Throws
    ''' if theming is unsupported or any step fails, which is the signal DrawButton uses to fall
    ''' back.
    ''' </summary>
    Public Sub DrawThemeButton(ByVal g As Graphics, _
                               ByVal bounds As Rectangle, _
                               Optional ByVal state As ButtonState = ButtonState.Normal, _
                               Optional ByVal focus As Boolean = False, _
                               Optional ByVal text As String = Nothing, _
                               Optional ByVal font As Font = Nothing, _
                               Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                               Optional ByVal image As Bitmap = Nothing, _
                               Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)

        If ThemeSupported Then
            ret = DrawThemeParts(themeh, _
                                 ThemeXP.BP_PARTS.BP_PUSHBUTTON, _
                                 state, _
                                 g, _
                                 bounds, _
                                 contentsBounds, _
                                 True)
        End If
        If ret Then
            ' Runs after DrawThemeParts has released the HDC, so GDI+ drawing on g is allowed
            ' again. The image is grayed only for Disabled.
            DrawImage(g, _
                      contentsBounds, _
                      image, _
                      imageAlign, _
                      (state = ButtonState.Disabled))
            If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
                Dim txtFlg As Integer
                txtFlg = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                ' Uses the same part and state as the background, so the theme chooses the text
                ' styling for that state.
                ret = DrawThemeText(themeh, _
                                    ThemeXP.BP_PARTS.BP_PUSHBUTTON, _
                                    state, _
                                    g, _
                                    contentsBounds, _
                                    text, _
                                    font, _
                                    txtFlg, _
                                    New Rectangle, _
                                    False)
            End If
        End If
        If ret Then
            If focus Then
                ControlPaint.DrawFocusRectangle(g, contentsBounds)
            End If
        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeButton")
        End If
    End Sub

    ''' <summary>
    ''' Classic push button drawn with ControlPaint. Hot and Defaulted have no classic counterpart
    ''' and render like Normal.
    ''' </summary>
    Public Sub DrawClassicButton(ByVal g As Graphics, _
                                 ByVal bounds As Rectangle, _
                                 Optional ByVal state As ButtonState = ButtonState.Normal, _
                                 Optional ByVal focus As Boolean = False, _
                                 Optional ByVal text As String = Nothing, _
                                 Optional ByVal font As Font = Nothing, _
                                 Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                                 Optional ByVal image As Bitmap = Nothing, _
                                 Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim classicState As Windows.Forms.ButtonState
        Select Case state
            Case ButtonState.Pressed
                classicState = Windows.Forms.ButtonState.Pushed
            Case ButtonState.Disabled
                classicState = Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = Windows.Forms.ButtonState.Normal
        End Select

        ' With focus, the raised button shrinks by 1 px on each side and a black 1 px border is
        ' drawn around the full bounds.
        If focus Then
            ControlPaint.DrawButton(g, New Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - 2, bounds.Height - 2), classicState)
            ControlPaint.DrawBorder(g, bounds, Color.Black, ButtonBorderStyle.Solid)
        Else
            ControlPaint.DrawButton(g, bounds, classicState)
        End If

        ' Contents get a 4 px margin; for example, bounds (0, 0, 75, 23) give (4, 4, 67, 15). A
        ' button 4 px or smaller in either direction gets no image, text or focus rectangle.
        If (bounds.Width > 4) AndAlso (bounds.Height > 4) Then
            Dim disabled As Boolean
            Dim txtColor As Color
            Dim contentsBounds As Rectangle

            contentsBounds = New Rectangle(bounds.X + 4, bounds.Y + 4, bounds.Width - 8, bounds.Height - 8)

            disabled = (state = ButtonState.Disabled)

            DrawImage(g, contentsBounds, image, imageAlign, disabled)

            txtColor = SystemColors.ControlText

            ' Disabled text uses ControlLight, and DrawText is also told to draw disabled.
            If disabled Then
                txtColor = SystemColors.ControlLight
            End If

            DrawText(g, contentsBounds, text, txtColor, font, textAlign, disabled)

            If focus Then
                ControlPaint.DrawFocusRectangle(g, contentsBounds)
            End If
        End If
    End Sub

    ''' <summary>
    ''' States 1 to 8, unchecked first and then checked, passed as the BP_RADIOBUTTON theme state.
    ''' </summary>
    Public Enum RadioButtonState As Integer
        UnCheckedNormal = 1
        UnCheckedHot
        UnCheckedPressed
        UnCheckedDisabled
        CheckedNormal
        CheckedHot
        CheckedPressed
        CheckedDisabled
    End Enum

    ''' <summary>
    ''' Public radio-button entry: a themed attempt, with classic fallback on any exception.
    ''' textAlign defaults to MiddleCenter here but to MiddleLeft in the two variants, so callers
    ''' relying on this method's default get centred text.
    ''' </summary>
    Public Sub DrawRadioButton(ByVal g As Graphics, _
                               ByVal bounds As Rectangle, _
                               Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, _
                               Optional ByVal focus As Boolean = False, _
                               Optional ByVal text As String = Nothing, _
                               Optional ByVal font As Font = Nothing, _
                               Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                               Optional ByVal image As Bitmap = Nothing, _
                               Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeRadioButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicRadioButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Themed radio button. The glyph is drawn at its true theme width in a full-height strip on
    ''' the left of bounds. The image, text and focus rectangle go in the area to its right after a
    ''' 4 px gap. Throws if any theme step fails.
    ''' </summary>
    Public Sub DrawThemeRadioButton(ByVal g As Graphics, _
                                    ByVal bounds As Rectangle, _
                                    Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal,
                                    Optional ByVal focus As Boolean = False, _
                                    Optional ByVal text As String = Nothing, _
                                    Optional ByVal font As Font = Nothing, _
                                    Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
                                    Optional ByVal image As Bitmap = Nothing, _
                                    Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        Dim radSize As Size
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)

        If ThemeSupported Then
            ' The glyph width drives the layout; if it cannot be read nothing is drawn and radSize
            ' stays empty.
            ret = GetThemePartsTrueSize(themeh, ThemeXP.BP_PARTS.BP_RADIOBUTTON,
                                        state, g, radSize)
        End If
        If ret Then
            ret = DrawThemeParts(themeh, _
                                 ThemeXP.BP_PARTS.BP_RADIOBUTTON, _
                                 state, _
                                 g, _
                                 New Rectangle(bounds.Left,
                                               bounds.Top,
                                               radSize.Width,
                                               bounds.Height), _
                                 New Rectangle, _
                                 False)
        End If
        ' Example: bounds (0, 0, 120, 20) with a 13 px glyph give a contents area of (17, 0, 103,
        ' 20).
        contentsBounds = New Rectangle(bounds.Left + radSize.Width + 4,
                                       bounds.Top,
                                       bounds.Width - 4 - radSize.Width,
                                       bounds.Height)
        Dim bgnd As Rectangle = contentsBounds
        If ret Then
            DrawImage(g, _
                      bgnd, _
                      image, _
                      imageAlign, _
                      (state = RadioButtonState.UnCheckedDisabled OrElse _
                      state = RadioButtonState.CheckedDisabled))
            If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
                Dim txtFlg As Integer
                txtFlg = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                ret = DrawThemeText(themeh, _
                                    ThemeXP.BP_PARTS.BP_RADIOBUTTON, _
                                    state, _
                                    g, _
                                    bgnd, _
                                    text, _
                                    font, _
                                    txtFlg, _
                                    New Rectangle, _
                                    False)
            End If
        End If
        If ret Then
            If focus Then
                ControlPaint.DrawFocusRectangle(g, bgnd)
            End If
        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeRadioButton")
        End If
    End Sub

    ''' <summary>
    ''' Classic radio button. Pressed and disabled states map to Pushed and Inactive, and the
    ''' Checked flag is ORed in for the four checked states. The glyph takes a fixed 13 px strip and
    ''' content starts 17 px in, the same layout a themed 13 px glyph gets with its 4 px gap.
    ''' </summary>
    Public Sub DrawClassicRadioButton(ByVal g As Graphics, _
                                      ByVal bounds As Rectangle, _
                                      Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, _
                                      Optional ByVal focus As Boolean = False, _
                                      Optional ByVal text As String = Nothing, _
                                      Optional ByVal font As Font = Nothing, _
                                      Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
                                      Optional ByVal image As Bitmap = Nothing, _
                                      Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim classicState As Windows.Forms.ButtonState
        Select Case state
            Case RadioButtonState.UnCheckedPressed, _
                    RadioButtonState.CheckedPressed
                classicState = Windows.Forms.ButtonState.Pushed
            Case RadioButtonState.UnCheckedDisabled, RadioButtonState.CheckedDisabled
                classicState = Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = Windows.Forms.ButtonState.Normal
        End Select
        ' Windows.Forms.ButtonState is a flags enum, so Checked combines with Pushed or Inactive;
        ' CheckedDisabled becomes Inactive Or Checked.
        Select Case state
            Case RadioButtonState.CheckedNormal, _
                    RadioButtonState.CheckedHot, _
                    RadioButtonState.CheckedPressed, _
                    RadioButtonState.CheckedDisabled
                classicState = classicState Or Windows.Forms.ButtonState.Checked
        End Select

        ControlPaint.DrawRadioButton(g, New Rectangle(bounds.Left,
                                                      bounds.Top,
                                                      13, bounds.Height), classicState)

        ' Bounds narrower than 17 px give this rectangle a negative width.
        Dim bgnd As Rectangle = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        Dim disabled As Boolean
        Select Case state
            Case RadioButtonState.UnCheckedDisabled, _
                    RadioButtonState.CheckedDisabled
                disabled = True
            Case Else
                disabled = False
        End Select

        DrawImage(g, bgnd, image, imageAlign, disabled)

        Dim txtColor As Color
        txtColor = SystemColors.ControlText
        If disabled Then
            txtColor = SystemColors.ControlLight
        End If
        DrawText(g, bgnd, text, txtColor, font, textAlign, disabled)

        If focus Then
            ControlPaint.DrawFocusRectangle(g, bgnd)
        End If
    End Sub

    ''' <summary>
    ''' States 1 to 12 in groups of four (unchecked, checked, mixed), passed as the BP_CHECKBOX
    ''' theme state.
    ''' </summary>
    Public Enum CheckBoxState As Integer
        UnCheckedNormal = 1
        UnCheckedHot
        UnCheckedPressed
        UnCheckedDisabled
        CheckedNormal
        CheckedHot
        CheckedPressed
        CheckedDisabled
        MixedNormal
        MixedHot
        MixedPressed
        MixedDisabled
    End Enum

    ''' <summary>
    ''' Public check-box entry, using the same try-themed, fall-back-to-classic pattern as
    ''' DrawButton.
    ''' </summary>
    Public Sub DrawCheckBox(ByVal g As Graphics, _
                            ByVal bounds As Rectangle, _
                            Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
                            Optional ByVal focus As Boolean = False, _
                            Optional ByVal text As String = Nothing, _
                            Optional ByVal font As Font = Nothing, _
                            Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
                            Optional ByVal image As Bitmap = Nothing, _
                            Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeCheckBox(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicCheckBox(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Themed check box, laid out like DrawThemeRadioButton: the glyph sits at its true width on
    ''' the left and the content starts 4 px to its right. The image is grayed for all three
    ''' disabled states. Throws if any theme step fails.
    ''' </summary>
    Public Sub DrawThemeCheckBox(ByVal g As Graphics, _
                            ByVal bounds As Rectangle, _
                            Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
                            Optional ByVal focus As Boolean = False, _
                            Optional ByVal text As String = Nothing, _
                            Optional ByVal font As Font = Nothing, _
                            Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
                            Optional ByVal image As Bitmap = Nothing, _
                            Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim ret As Boolean = False
        Dim chkSize As Size
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)

        If ThemeSupported Then
            ret = GetThemePartsTrueSize(themeh, ThemeXP.BP_PARTS.BP_CHECKBOX,
                                        state, g, chkSize)
        End If
        If ret Then
            ret = DrawThemeParts(themeh, _
                                 ThemeXP.BP_PARTS.BP_CHECKBOX, _
                                 state, _
                                 g, _
                                 New Rectangle(bounds.Left,
                                               bounds.Top,
                                               chkSize.Width,
                                               bounds.Height), _
                                 New Rectangle, _
                                 False)
        End If
        contentsBounds = New Rectangle(bounds.Left + chkSize.Width + 4,
                                       bounds.Top,
                                       bounds.Width - 4 - chkSize.Width,
                                       bounds.Height)
        Dim bgnd As Rectangle = contentsBounds
        If ret Then
            DrawImage(g, _
                      bgnd, _
                      image, _
                      imageAlign, _
                      (state = CheckBoxState.UnCheckedDisabled OrElse _
                      state = CheckBoxState.CheckedDisabled OrElse _
                      state = CheckBoxState.MixedDisabled))
            If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
                Dim txtFlg As Integer
                txtFlg = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                ret = DrawThemeText(themeh, _
                                    ThemeXP.BP_PARTS.BP_CHECKBOX, _
                                    state, _
                                    g, _
                                    bgnd, _
                                    text, _
                                    font, _
                                    txtFlg, _
                                    New Rectangle, _
                                    False)
            End If
        End If
        If ret Then
            If focus Then
                ControlPaint.DrawFocusRectangle(g, bgnd)
            End If
        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeCheckBox")
        End If
    End Sub

    ''' <summary>
    ''' Classic check box. The mixed states are not in the Checked list, so ControlPaint draws an
    ''' empty box and a filled square is painted on top.
    ''' </summary>
    Public Sub DrawClassicCheckBox(ByVal g As Graphics, _
                                      ByVal bounds As Rectangle, _
                                      Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
                                      Optional ByVal focus As Boolean = False, _
                                      Optional ByVal text As String = Nothing, _
                                      Optional ByVal font As Font = Nothing, _
                                      Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
                                      Optional ByVal image As Bitmap = Nothing, _
                                      Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim classicState As Windows.Forms.ButtonState
        Select Case state
            Case CheckBoxState.UnCheckedPressed, _
                    CheckBoxState.CheckedPressed, _
                    CheckBoxState.MixedPressed
                classicState = Windows.Forms.ButtonState.Pushed
            Case CheckBoxState.UnCheckedDisabled, _
                    CheckBoxState.CheckedDisabled, _
                    CheckBoxState.MixedDisabled
                classicState = Windows.Forms.ButtonState.Inactive
            Case Else
                classicState = Windows.Forms.ButtonState.Normal
        End Select
        Select Case state
            Case CheckBoxState.CheckedNormal, _
                    CheckBoxState.CheckedHot, _
                    CheckBoxState.CheckedPressed, _
                    CheckBoxState.CheckedDisabled
                classicState = classicState Or Windows.Forms.ButtonState.Checked
        End Select

        ' The box is drawn in a fixed 13 px strip, the same width the radio glyph uses.
        ControlPaint.DrawCheckBox(g, New Rectangle(bounds.Left,
                                                      bounds.Top,
                                                      13, bounds.Height), classicState)

        ' The 7x7 square sits 3 px inside a 13 px box assumed to be centred in the height.
        ' Example: Height 21 gives Top + (21 - 13) \ 2 + 3 = Top + 7. MixedDisabled fills with
        ' GrayText and the other mixed states fill with ControlText.
        Select Case state
            Case CheckBoxState.MixedDisabled
                g.FillRectangle(New SolidBrush(SystemColors.GrayText),
                                New Rectangle(bounds.Left + 3,
                                              bounds.Top + ((bounds.Height - 13) \ 2) + 3,
                                              7, 7))
            Case CheckBoxState.MixedNormal, _
                    CheckBoxState.MixedHot, _
                    CheckBoxState.MixedPressed
                g.FillRectangle(New SolidBrush(SystemColors.ControlText),
                                New Rectangle(bounds.Left + 3,
                                              bounds.Top + ((bounds.Height - 13) \ 2) + 3,
                                              7, 7))
        End Select

        Dim bgnd As Rectangle = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        Dim disabled As Boolean
        Select Case state
            Case CheckBoxState.UnCheckedDisabled, _
                    CheckBoxState.CheckedDisabled, _
                    CheckBoxState.MixedDisabled
                disabled = True
            Case Else
                disabled = False
        End Select

        DrawImage(g, bgnd, image, imageAlign, disabled)

        Dim txtColor As Color
        txtColor = SystemColors.ControlText
        If disabled Then
            txtColor = SystemColors.ControlLight
        End If
        DrawText(g, bgnd, text, txtColor, font, textAlign, disabled)

        If focus Then
            ControlPaint.DrawFocusRectangle(g, bgnd)
        End If
    End Sub

    ''' <summary>
    ''' Group box states, passed as the BP_GROUPBOX theme state.
    ''' </summary>
    Public Enum GroupBoxState As Integer
        Normal = 1
        Disabled
    End Enum

    ''' <summary>
    ''' Public group-box entry. targetcontrol supplies the background used to clear the caption area
    ''' in the themed path; the classic fallback does not take it.
    ''' </summary>
    Public Sub DrawGroupBox(ByVal g As Graphics, _
                            ByVal bounds As Rectangle, _
                            ByVal targetcontrol As Control, _
                            Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
                            Optional ByVal text As String = Nothing, _
                            Optional ByVal font As Font = Nothing)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeGroupBox(g, bounds, targetcontrol, state, text, font)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicGroupBox(g, bounds, state, text, font)
        End If
    End Sub

    ''' <summary>
    ''' Themed group box. The frame starts half a caption height below bounds.Top so its line runs
    ''' through the caption. The caption area is then cleared and the text drawn over it. Throws if
    ''' theming is unsupported or any step fails.
    ''' </summary>
    Public Sub DrawThemeGroupBox(ByVal g As Graphics, _
                            ByVal bounds As Rectangle, _
                            ByVal targetcontrol As Control, _
                            Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
                            Optional ByVal text As String = Nothing, _
                            Optional ByVal font As Font = Nothing)
        Dim ret As Boolean = False
        Dim txtSize As Size
        If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
            ' ToSize truncates, so a measured 52.7 x 15.3 becomes 52 x 15. Without text or font,
            ' txtSize stays empty and the frame uses the full bounds.
            txtSize = g.MeasureString(text, font).ToSize
        End If
        ' Half the height is rounded half to even: a caption 15 px high gives CInt(7.5) = 8, and
        ' one 13 px high gives CInt(6.5) = 6.
        Dim lineY As Integer = CInt(txtSize.Height / 2)
        Dim bgnd As New Rectangle(bounds.Left,
                                  bounds.Top + lineY,
                                  bounds.Width,
                                  bounds.Height - lineY)
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        If ThemeSupported Then
            ret = DrawThemeParts(themeh, _
                                     ThemeXP.BP_PARTS.BP_GROUPBOX, _
                                     state, _
                                     g, _
                                     bgnd, _
                                     New Rectangle, _
                                     False)
        End If
        If ret Then
            ' The caption box starts 7 px in and is 1 px larger than the measured text, capped at
            ' bounds.Width - 7. Text 200 px wide in bounds 150 px wide gets width 143.
            Dim fillRect As Rectangle = New Rectangle(bounds.Left + 7,
                                                      bounds.Top,
                                                      txtSize.Width + 1,
                                                      txtSize.Height + 1)
            If fillRect.Width > bounds.Width - 7 Then
                fillRect.Width = bounds.Width - 7
            End If
            Dim bcol As Color = targetcontrol.BackColor
            ' A transparent control asks the theme to paint its parent's background under the
            ' caption; otherwise the caption area is filled with BackColor. Either way the frame
            ' line under the caption is covered.
            If bcol.Equals(Color.Transparent) Then
                ret = DrawThemeParentBackground(targetcontrol.Handle,
                                            g,
                                            fillRect)
            Else
                g.FillRectangle(New SolidBrush(targetcontrol.BackColor), fillRect)
            End If

            ' The text is drawn only if clearing the caption area succeeded.
            If ret AndAlso _
                Not String.IsNullOrEmpty(text) AndAlso _
                font IsNot Nothing Then
                ' Text starts 2 px right of the cleared area. DT_NOPREFIX draws "&" literally,
                ' unlike the classic path, which shows hotkey prefixes.
                fillRect.Offset(2, 0)
                Dim flag As Integer
                flag = ThemeXP.DrawTextFlags.DT_LEFT Or ThemeXP.DrawTextFlags.DT_TOP Or _
                        ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_NOPREFIX
                ret = DrawThemeText(themeh, _
                                    ThemeXP.BP_PARTS.BP_GROUPBOX, _
                                    state, _
                                    g, _
                                    fillRect, _
                                    text, _
                                    font, _
                                    flag, _
                                    New Rectangle, _
                                    False)
            End If

        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeGroupBox")
        End If
    End Sub

    ''' <summary>
    ''' Classic group box drawn with GDI+. An etched frame made of two offset rectangles is clipped
    ''' so it does not cross the caption, and the caption text is drawn after it. It uses the same
    ''' lineY and caption box as the themed version.
    ''' </summary>
    Public Sub DrawClassicGroupBox(ByVal g As Graphics, _
                            ByVal bounds As Rectangle, _
                            Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
                            Optional ByVal text As String = Nothing, _
                            Optional ByVal font As Font = Nothing)
        Dim txtSize As Size
        If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
            txtSize = g.MeasureString(text, font).ToSize
        End If
        Dim lineY As Integer = CInt(txtSize.Height / 2)
        Dim bgnd As New Rectangle(bounds.Left,
                                  bounds.Top + lineY,
                                  bounds.Width,
                                  bounds.Height - lineY)
        Dim fillRect As Rectangle = New Rectangle(bounds.Left + 7,
                                                  bounds.Top,
                                                  txtSize.Width + 1,
                                                  txtSize.Height + 1)
        If fillRect.Width > bounds.Width - 7 Then
            fillRect.Width = bounds.Width - 7
        End If
        Dim curclip As Region = g.Clip
        Dim newclip As Region = New Region(bgnd)
        ' The frame is 2 px smaller than the area, so the light copy offset by (1, 1) still stays
        ' inside bounds.
        Const b As Integer = 2
        Dim wRect As Rectangle = New Rectangle(bounds.Left,
                                               bounds.Top + lineY,
                                               bounds.Width - b,
                                               bounds.Height - lineY - b)
        bgnd = wRect
        ' XOR removes the overlap of the caption box and the frame area from the clip. The part of
        ' the caption box above the frame is added, but no frame line lies there.
        newclip.Xor(fillRect)
        g.Clip = newclip

        ' A light rectangle one pixel down and right, then a dark one at the original position,
        ' gives the etched look.
        bgnd.Offset(1, 1)
        g.DrawRectangle(New Pen(SystemColors.ControlLightLight), bgnd)
        bgnd.Offset(-1, -1)
        g.DrawRectangle(New Pen(SystemColors.ControlDark), bgnd)

        ' Limits the caption text to the caption box.
        g.Clip = New Region(fillRect)

        fillRect.Offset(2, 0)

        Dim txtColor As Color = SystemColors.ControlText
        If state = GroupBoxState.Disabled Then
            txtColor = SystemColors.GrayText
        End If

        ' NoWrap keeps the caption on one line, and trimming adds an ellipsis when it does not
        ' fit.
        Dim Sf As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
        With Sf
            .Trimming = StringTrimming.EllipsisCharacter
            .HotkeyPrefix = HotkeyPrefix.Show
        End With

        ' Disabled captions are embossed: a ControlLightLight copy 1 px down and right sits under
        ' the GrayText text. Font here binds to the font parameter, because VB names are
        ' case-insensitive.
        If state = GroupBoxState.Disabled Then
            g.DrawString(text, Font, New SolidBrush(SystemColors.ControlLightLight), New RectangleF(fillRect.X + 1, fillRect.Y + 1, fillRect.Width, fillRect.Height), Sf)
        End If

        g.DrawString(text, Font, New SolidBrush(txtColor), New RectangleF(fillRect.X, fillRect.Y, fillRect.Width, fillRect.Height), Sf)

        ' Restores the caller's clip, which was replaced twice above.
        g.Clip = curclip
    End Sub

    ''' <summary>
    ''' Header item states, passed as the HP_HEADERITEM theme state.
    ''' </summary>
    Public Enum HeaderItemState As Integer
        Normal = 1
        Hot = 2
        Pressed = 3
    End Enum

    ''' <summary>
    ''' Direction of the sort arrow; None draws no arrow.
    ''' </summary>
    Public Enum HeaderSortArrow As Integer
        None = 0
        SortedUp = 1
        SortedDown = 2
    End Enum

    ''' <summary>
    ''' Public header-item entry: a themed attempt, with classic fallback on any exception.
    ''' </summary>
    Public Sub DrawHeaderItem(ByVal g As Graphics,
                            ByVal bounds As Rectangle,
                            Optional ByVal state As HeaderItemState = HeaderItemState.Normal,
                            Optional ByVal text As String = Nothing,
                            Optional ByVal font As Font = Nothing,
                            Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal image As Bitmap = Nothing,
                            Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeHeaderItem(g, bounds, state, text, font, textAlign, image, imageAlign, SortArrow)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicHeaderItem(g, bounds, state, text, font, textAlign, image, imageAlign, SortArrow)
        End If
    End Sub

    ''' <summary>
    ''' Themed header item. It draws HP_HEADERITEM and reads its content rectangle, then draws the
    ''' image, then the text while measuring its extent. The sort arrow goes right after the
    ''' measured text. The arrow is drawn only when text and font are given, and then with
    ''' anti-aliasing.
    ''' </summary>
    Public Sub DrawThemeHeaderItem(ByVal g As Graphics,
                            ByVal bounds As Rectangle,
                            Optional ByVal state As HeaderItemState = HeaderItemState.Normal,
                            Optional ByVal text As String = Nothing,
                            Optional ByVal font As Font = Nothing,
                            Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal image As Bitmap = Nothing,
                            Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        Dim ret As Boolean = False
        Dim contentsBounds As Rectangle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Header)

        If ThemeSupported Then
            ret = DrawThemeParts(themeh, _
                                 ThemeXP.HP_PARTS.HP_HEADERITEM, _
                                 state, _
                                 g, _
                                 bounds, _
                                 contentsBounds, _
                                 True)
        End If

        If ret Then
            DrawImage(g, _
                      contentsBounds, _
                      image, _
                      imageAlign, _
                      (state = 4))

            If Not String.IsNullOrEmpty(text) AndAlso font IsNot Nothing Then
                Dim txtFlg As Integer
                txtFlg = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                Dim txtbound As Rectangle

                ret = DrawThemeText(themeh, _
                                    ThemeXP.HP_PARTS.HP_HEADERITEM, _
                                    state, _
                                    g, _
                                    contentsBounds, _
                                    text, _
                                    font, _
                                    txtFlg, _
                                    txtbound, _
                                    True)

                ' The arrow area starts at the right edge of the measured text and is bounds.Width
                ' minus the text width minus 7 wide. Bounds 100 px wide with text 40 px wide give
                ' an area 53 px wide.
                DrawHeaderSortArrow(g,
                                   New Rectangle(txtbound.Right, _
                                                 txtbound.Top, _
                                                 bounds.Width - txtbound.Width - 7, _
                                                 bounds.Height), _
                                   SortArrow, _
                                   True)

            End If
        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeHeaderItem")
        End If
    End Sub

    ''' <summary>
    ''' Classic header item: a raised ControlPaint button, or for Pressed a pushed one with an extra
    ''' ControlDark line along the bottom and right edges. Content is inset 4 px on the left, 2 px
    ''' on the right and 2 px top and bottom.
    ''' </summary>
    Public Sub DrawClassicHeaderItem(ByVal g As Graphics,
                            ByVal bounds As Rectangle,
                            Optional ByVal state As HeaderItemState = HeaderItemState.Normal,
                            Optional ByVal text As String = Nothing,
                            Optional ByVal font As Font = Nothing,
                            Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal image As Bitmap = Nothing,
                            Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter,
                            Optional ByVal SortArrow As HeaderSortArrow = HeaderSortArrow.None)
        If state = HeaderItemState.Pressed Then
            ControlPaint.DrawButton(g, bounds, Windows.Forms.ButtonState.Pushed)
            Dim pen As Pen = New Pen(SystemColors.ControlDark)
            g.DrawLine(pen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
            g.DrawLine(pen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1)
        Else
            ControlPaint.DrawButton(g, bounds, Windows.Forms.ButtonState.Normal)
        End If

        ' An item 4 px or smaller in either direction gets no content.
        If (bounds.Width > 4) AndAlso (bounds.Height > 4) Then
            Dim disabled As Boolean
            Dim txtColor As Color
            Dim contentsBounds As Rectangle

            contentsBounds = New Rectangle(bounds.X + 4, bounds.Y + 2, bounds.Width - 6, bounds.Height - 4)

            disabled = (state = 4)

            DrawImage(g, contentsBounds, image, imageAlign, disabled)

            txtColor = SystemColors.ControlText

            If disabled Then
                txtColor = SystemColors.ControlLight
            End If

            DrawText(g, contentsBounds, text, txtColor, font, textAlign, disabled)

            ' The arrow follows the text as measured by GDI+ inside the content box. Content (4,
            ' 2, 94, 19) with text 40 px wide puts the arrow area at x 44 with width 52.
            If SortArrow <> HeaderSortArrow.None Then
                Dim textSize As SizeF = g.MeasureString(text, font, New SizeF(contentsBounds.Width, contentsBounds.Height))
                Dim arrowBounds As Rectangle = New Rectangle(contentsBounds.Left + textSize.Width, _
                                                     contentsBounds.Top, _
                                                     CInt(contentsBounds.Width - textSize.Width - 2), _
                                                     contentsBounds.Height)
                DrawHeaderSortArrow(g,
                               arrowBounds,
                               SortArrow, _
                               False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Draws a 7x7 outlined triangle as two-tone lines: ControlDark on the shadow edges and
    ''' ControlLightLight on the lit edges. It sits 8 px right of bounds.Left, centred vertically
    ''' and clipped to bounds. None returns before the clip is touched.
    ''' </summary>
    Public Sub DrawHeaderSortArrow(ByVal g As Graphics,
                                  ByVal bounds As Rectangle,
                                  ByVal SortArrow As HeaderSortArrow,
                                  Optional ByVal HighQuality As Boolean = False)
        If SortArrow = HeaderSortArrow.None Then
            Return
        End If

        Dim arrowSize As Size = New Size(7, 7)
        Dim arrowPoint As Point
        Dim curclip As Region = g.Clip
        bounds.Size = New Size(bounds.Width, bounds.Height)
        g.Clip = New Region(bounds)
        ' Example: bounds.Height 20 gives Top + (20 - 7) \ 2 = Top + 6.
        arrowPoint = New Point(bounds.Left + 8,
                               bounds.Top + ((bounds.Height - arrowSize.Height) \ 2))

        Select Case SortArrow
            Case HeaderSortArrow.SortedUp

                ' Only the clip is restored at the end; the AntiAlias smoothing mode stays set on
                ' g.
                If HighQuality Then
                    g.SmoothingMode = SmoothingMode.AntiAlias
                End If
                ' Up arrow: the apex is at X + 3.5 rounded half to even, so X + 4 for an even X
                ' and X + 3 for an odd one. The left edge is dark; the base and right edge are
                ' light.
                g.DrawLine(New Pen(SystemColors.ControlDark),
                           CInt(arrowPoint.X + arrowSize.Width / 2),
                           arrowPoint.Y,
                           arrowPoint.X,
                           arrowPoint.Y + arrowSize.Height)
                g.DrawLine(New Pen(SystemColors.ControlLightLight),
                           arrowPoint.X,
                           arrowPoint.Y + arrowSize.Height,
                           arrowPoint.X + arrowSize.Width,
                           arrowPoint.Y + arrowSize.Height)
                g.DrawLine(New Pen(SystemColors.ControlLightLight),
                           CInt(arrowPoint.X + arrowSize.Width / 2),
                           arrowPoint.Y,
                           arrowPoint.X + arrowSize.Height,
                           arrowPoint.Y + arrowSize.Height)

            ' Down arrow with the apex at the bottom: the top and left edges are dark and the
            ' right edge is light.
            Case HeaderSortArrow.SortedDown

                If HighQuality Then
                    g.SmoothingMode = SmoothingMode.AntiAlias
                End If
                Dim sh_Pen As Pen = New Pen(SystemColors.ControlDark)
                g.DrawLine(sh_Pen,
                           arrowPoint.X,
                           arrowPoint.Y,
                           arrowPoint.X + arrowSize.Width,
                           arrowPoint.Y)
                g.DrawLine(sh_Pen,
                           arrowPoint.X,
                           arrowPoint.Y,
                           CInt(arrowPoint.X + arrowSize.Width / 2),
                           arrowPoint.Y + arrowSize.Height)
                sh_Pen = New Pen(SystemColors.ControlLightLight)
                g.DrawLine(sh_Pen,
                           CInt(arrowPoint.X + arrowSize.Width / 2),
                           arrowPoint.Y + arrowSize.Height,
                           arrowPoint.X + arrowSize.Width,
                           arrowPoint.Y)
        End Select

        ' Restores the clip captured on entry.
        g.Clip = curclip
    End Sub

    ''' <summary>
    ''' Public tree-view expand glyph at location: a themed attempt sized by GetTreeviewGlyph,
    ''' falling back to the classic 9x9 box on any exception.
    ''' </summary>
    Public Sub DrawTreeviewGlyph(ByVal g As Graphics,
                                 ByVal location As Point,
                                 Optional ByVal opened As Boolean = False)
        Dim ret As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeTreeviewGlyph(g, location, opened)
                ret = True
            Catch ex As Exception
                ret = False
            End Try
        End If
        If Not ret Then
            DrawClassicTreeviewGlyph(g, location, opened)
        End If
    End Sub

    ''' <summary>
    ''' Themed glyph: TVP_GLYPH in the opened or closed state. Throws if theming is unsupported or
    ''' the draw fails.
    ''' </summary>
    Public Sub DrawThemeTreeviewGlyph(ByVal g As Graphics,
                                 ByVal location As Point,
                                 Optional ByVal opened As Boolean = False)
        Dim ret As Boolean = False
        Dim nparts As ThemeXP.UXGLYPHPARTS
        Dim nstate As ThemeXP.UxThemeGLYPHStates
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Treeview)
        nparts = ThemeXP.UXGLYPHPARTS.TVP_GLYPH
        nstate = ThemeXP.UxThemeGLYPHStates.GLPS_CLOSED
        If opened Then
            nstate = ThemeXP.UxThemeGLYPHStates.GLPS_OPENED
        End If
        ' The size comes from GetTreeviewGlyph, so it is the theme's true size or 9x9.
        Dim bounds As Rectangle = New Rectangle(location, _
                                                GetTreeviewGlyph(g))
        If ThemeSupported Then
            ret = DrawThemeParts(themeh, _
                                 nparts, _
                                 nstate, _
                                 g, _
                                 bounds, _
                                 New Rectangle, _
                                 False)
        End If
        If Not ret Then
            Throw New Exception("Faild DrawThemeTreevieGlyph")
        End If
    End Sub

    ''' <summary>
    ''' Classic glyph: a white 9x9 square with a black outline and a horizontal bar for minus, plus
    ''' a vertical bar when closed to make a plus. DrawRectangle covers width + 1 pixels, so the 8x8
    ''' outline fills the 9x9 square.
    ''' </summary>
    Public Sub DrawClassicTreeviewGlyph(ByVal g As Graphics,
                                 ByVal location As Point,
                                 Optional ByVal opened As Boolean = False)
        Dim LinePen As Pen = New Pen(Color.Black)
        g.FillRectangle(New SolidBrush(Color.White),
                   New Rectangle(location, New Size(9, 9)))
        g.DrawRectangle(LinePen, New Rectangle(location, New Size(8, 8)))
        ' Both bars run from offset 2 to 6 and cross at the centre offset 4.
        g.DrawLine(LinePen, location.X + 2, location.Y + 4,
                   location.X + 2 + 4, location.Y + 4)
        If Not opened Then
            g.DrawLine(LinePen, location.X + 4, location.Y + 2,
                       location.X + 4, location.Y + 2 + 4)
        End If
    End Sub

    ''' <summary>
    ''' Glyph size used for layout: the theme's true size of the closed glyph when available,
    ''' otherwise 9x9. Any exception from the themed path, including its own failure exception,
    ''' selects the classic size.
    ''' </summary>
    Public Function GetTreeviewGlyph(ByVal g As Graphics) As Size
        If ThemeSupported Then
            Try
                Return GetThemeTreeviewGlyph(g)
            Catch ex As Exception
            End Try
        End If
        Return GetClassicTreeviewGlyph()
    End Function

    ''' <summary>
    ''' Writes the size through the function's own return variable passed ByRef, and throws when the
    ''' size cannot be read, which GetTreeviewGlyph catches. Only the closed state is measured.
    ''' </summary>
    Public Function GetThemeTreeviewGlyph(ByVal g As Graphics) As Size
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Treeview)
        Dim nstate As ThemeXP.UxThemeGLYPHStates
        nstate = ThemeXP.UxThemeGLYPHStates.GLPS_CLOSED
        If Not GetThemePartsTrueSize(themeh, _
                                     ThemeXP.UXGLYPHPARTS.TVP_GLYPH, _
                                     nstate, _
                                     g, _
                                     GetThemeTreeviewGlyph) Then
            Throw New Exception("Faild GetThemeTreeviewGlyph")
        End If
    End Function

    ''' <summary>
    ''' Matches the 9x9 square drawn by DrawClassicTreeviewGlyph.
    ''' </summary>
    Public Function GetClassicTreeviewGlyph() As Size
        Return New Size(9, 9)
    End Function

End Class
