Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' ThemeTextBox の概要の説明です。
''' </summary>
<ToolboxBitmap(GetType(ThemeTextBox), "ThemeTextBox.bmp")> _
Public Class ThemeTextBox
    Inherits System.Windows.Forms.TextBox
    Implements IThemeControl

#Region "フィールド部分"
#Region "Win32API"
    ''' <summary>
    ''' GetWindowDC gives a DC that covers the whole window, border included, which is needed to
    ''' draw outside the client area. It must be freed with ReleaseDC.
    ''' </summary>
    <DllImport("user32.dll")> _
    Private Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32.dll")> _
    Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    End Function
#End Region
    ''' <summary>
    ''' Win32 message asking a window to paint its non-client frame.
    ''' </summary>
    Private Const WM_NCPAINT As Integer = &H85
    ''' <summary>
    ''' The painter is created at declaration so it is available to WndProc before the constructor
    ''' body would run.
    ''' </summary>
    Private WithEvents myThemePaint As New ThemeControlPaint
#End Region

#Region "Winプロシージャー"
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base paints the standard frame first. The themed frame drawn afterwards covers it.
        MyBase.WndProc(m)

        ' Only with theme support is the frame redrawn. Otherwise the standard border remains.
        If myThemePaint.ThemeSupported Then
            If m.Msg = WM_NCPAINT Then
                ' 描き終えたら Graphics とウィンドウの DC を解放する
                Dim hDC As IntPtr = GetWindowDC(Me.Handle)
                Dim g As Graphics = Graphics.FromHdc(hDC)
                DrawEditFrame(g)
                ' The Graphics wraps the DC, so it is disposed before the DC is released.
                g.Dispose()
                ReleaseDC(Me.Handle, hDC)
            End If
        End If
    End Sub
#End Region

#Region "Editのフレームの描画"
    Private Sub DrawEditFrame(ByVal g As Graphics)
        ' The whole themed edit box is rendered off-screen. The clipping below then copies only
        ' its border to the window.
        Dim screen As New Bitmap(Me.Width, Me.Height)
        Dim screenG As Graphics = Graphics.FromImage(screen)
        Dim state As ThemeXP.UxThemeEDITTEXTStates

        'テキストボックスの描画
        '状態に応じた画像の選択
        If Me.Enabled = False Then
            ' Disabled takes precedence over ReadOnly. For example, a disabled read-only box is
            ' drawn with ETS_DISABLED.
            state = ThemeXP.UxThemeEDITTEXTStates.ETS_DISABLED
        Else
            If Me.ReadOnly = True Then
                state = ThemeXP.UxThemeEDITTEXTStates.ETS_READONLY
            Else
                state = ThemeXP.UxThemeEDITTEXTStates.ETS_NORMAL
            End If
        End If
        'イメージとテキストの描画
        myThemePaint.DrawThemeParts( _
            ThemeControlPaint.ThemePartsClass.Edit, _
            ThemeXP.UxThemeEDITTEXTParts.ETP_EDITTEXT, _
            CInt(state), screenG, _
            New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height) _
            )
        ' Width of the border band, in pixels, taken from each edge.
        Dim sizBars As New Size(2, 2)
        ' For example, with Width 200 and Height 24 the bands are (0,0,200,2), (0,22,200,2),
        ' (0,0,2,24) and (198,0,2,24).
        Dim rgnMain As New Region(New Rectangle(0, 0, Me.Width, sizBars.Height))
        rgnMain.Union(New Rectangle(0, Me.Height - sizBars.Height, Me.Width, sizBars.Height))
        rgnMain.Union(New Rectangle(0, 0, sizBars.Width, Me.Height))
        rgnMain.Union(New Rectangle(Me.Width - sizBars.Width, 0, sizBars.Width, Me.Height))
        ' A 19-pixel strip on the right is added to the copied area. With the same size it is
        ' (181,1,19,22).
        Dim rectScroll As New Rectangle(Me.Width - 19, 1, 19, Me.Height - 2)
        rgnMain.Union(rectScroll)
        ' The clip keeps the copy to the region, so the text area inside the border is not painted
        ' over.
        g.Clip = rgnMain
        g.DrawImage(screen, 0, 0, Me.Width, Me.Height)
        g.ResetClip()
        ' 作業用の画像と領域を解放する
        screenG.Dispose()
        screen.Dispose()
        rgnMain.Dispose()
    End Sub
#End Region

#Region "ClassicOveridesのオーバーライド"
    ''' <summary>
    ''' テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("表示"), _
     Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。"), _
     DefaultValue(GetType(Boolean), "False")> _
    Public Overloads Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            ' Always False. The themed frame in WndProc is drawn regardless of this value.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Any assignment throws, even an assignment of False.
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property
#End Region

End Class
