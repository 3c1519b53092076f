' Draws a themed edit-style frame over a list box's non-client area after Windows has painted it.
' WndProc lets the base handle each message first. Then, on WM_NCPAINT with theming available, it
' gets a whole-window DC and calls DrawListBoxFrame. That method renders the themed edit part into
' an offscreen bitmap and copies only the border strips and a right-hand strip onto the window.
' Classic custom drawing is not supported, so without theme support the stock frame stays.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Namespace ThemeControl
<System.Drawing.ToolboxBitmapAttribute(GetType(ThemeListBox), "ThemeListBox.bmp")> Public Class ThemeListBox
    Inherits System.Windows.Forms.ListBox
    Implements IThemeControl

#Region " WndProc "

    ''Windowに送信されたメッセージで渡されるパラメータ
    Private Const WM_NCPAINT As Integer = 133 'フレームを作成する必要がある時

    ''' <summary>
    ''' Windowプロシージャ。どうしてもキャッチしたいメッセージがある場合はここに記入。
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' The base call has to come first, so the default non-client painting is done before the
        ' themed frame is drawn over it rather than after.
        Call MyBase.WndProc(m)

        'テーマ表示が有効の場合
        If myThemePaint.ThemeSupported = True AndAlso _
           m.Msg = WM_NCPAINT Then

            ' GetWindowDC covers the whole window, including the non-client area, so drawing
            ' coordinates start at the window's outer top-left corner.
            ' 描き終えたら Graphics とウィンドウの DC を解放する
            Dim hDC As IntPtr = GetWindowDC(Me.Handle)
            Using g As Graphics = Graphics.FromHdc(hDC)
                DrawListBoxFrame(g)
            End Using
            ' The window DC is released only after the Graphics that wraps it has been disposed by
            ' the Using block.
            ReleaseDC(Me.Handle, hDC)

        End If

    End Sub
#End Region

#Region " API "

    <DllImport("user32.dll")> Private Shared Overloads Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr

    End Function

    <DllImport("user32.dll")> Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

    End Function

#End Region

#Region " メソッド "

    ''' <summary>
    ''' MyControlの枠を描く
    ''' </summary>
    Private Sub DrawListBoxFrame(ByVal g As Graphics)

        '描画用のグラフィックを作成
        Dim myBitmap As New Bitmap(Me.Width, Me.Height)
        ' The full window size is rendered offscreen, and the clip region built below decides
        ' which parts reach the window; the rest of the bitmap is discarded.
        Dim g2 As Graphics = Graphics.FromImage(myBitmap)

        'コントロールの状態を見た目に反映させる
        Dim myState As ThemeXP.UxThemeEDITTEXTStates
        ' A disabled control maps to ETS_DISABLED; every other case uses ETS_NORMAL.
        If Me.Enabled = False Then

            '描画色設定
            myState = ThemeXP.UxThemeEDITTEXTStates.ETS_DISABLED

        Else

            '描画色設定
            myState = ThemeXP.UxThemeEDITTEXTStates.ETS_NORMAL

        End If

        '背景色を描画
        Call myThemePaint.DrawThemeParts(ThemeControlPaint.ThemePartsClass.Edit, _
                                         ThemeXP.UxThemeEDITStates.EP_EDITTEXT, _
                                         myState, _
                                         g2, _
                                         New Rectangle(0, 0, Me.Width, Me.Height))

        '境界線の幅を引く
        Dim myBorderSize As New Size(2, 2)

        '境界線を描画
        Dim myBorderDraw As New Region(New Rectangle(0, 0, Me.Width, myBorderSize.Height))
        ' Example for a 120×80 window: top (0,0,120,2), bottom (0,78,120,2), left (0,0,2,80),
        ' right (118,0,2,80). The strip added below is (101,1,19,78), added whether or not a
        ' scroll bar is shown.
        myBorderDraw.Union(New Rectangle(0, Me.Height - myBorderSize.Height, Me.Width, myBorderSize.Height))
        myBorderDraw.Union(New Rectangle(0, 0, myBorderSize.Width, Me.Height))
        myBorderDraw.Union(New Rectangle(Me.Width - myBorderSize.Width, 0, myBorderSize.Width, Me.Height))

        '19は縦のスクロールバーの幅
        Dim myScrollBarDraw As New Rectangle(Me.Width - 19, 1, 19, Me.Height - 2)
        myBorderDraw.Union(myScrollBarDraw)

        '描画領域を設定
        g.Clip = myBorderDraw

        '描画（実際には、g→Meの描画内容を描画）
        g.DrawImage(myBitmap, 0, 0, Me.Width, Me.Height)

        '描画領域を解除する
        g.ResetClip()

        '作業用の画像と領域を解放する
        g2.Dispose()
        ' The Graphics drawing into the bitmap is disposed before the bitmap itself.
        myBitmap.Dispose()
        myBorderDraw.Dispose()

    End Sub
#End Region

#Region " プロパティ "

    <System.ComponentModel.Category("表示"), _
     System.ComponentModel.DefaultValue(GetType(Boolean), "False"), _
     System.ComponentModel.Description("テーマ表示が無効な時も、クラシック表示を独自の描画で行うか？を設定します。値の取得も可能です。")> _
    Public Property ClassicOverrides() As Boolean Implements IThemeControl.ClassicOverrides
        Get
            ' The getter always returns False and the setter throws, so WndProc's decision depends
            ' on ThemeSupported alone.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Throw New System.ApplicationException("このコントロールは、クラシック表示の独自描画をサポートしません。")
        End Set
    End Property

#End Region

#Region " ThemePaintの設定＆イベントハンドル "

    Private WithEvents myThemePaint As ThemeControlPaint

#End Region

    ''' <summary>
    ''' Created here because WndProc reads it on each message once the window handle exists.
    ''' </summary>
    Public Sub New()
        'VS.NET のウィンドウ フォーム デザイナで必要です。
        myThemePaint = New ThemeControlPaint

    End Sub

End Class
End Namespace
