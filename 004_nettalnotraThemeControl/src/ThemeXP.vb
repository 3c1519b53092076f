Imports System.Runtime.InteropServices

''' <summary>
''' uxtheme.dll（ビジュアルスタイル）と gdi32.dll のラッパー。
''' 定数と列挙値は Windows SDK のヘッダ（vsstyle.h, uxtheme.h, winuser.h）のもの。
''' </summary>
Public Class ThemeXP

#Region " 構造体 "
    ''' <summary>
    ''' Four sequential Integers match the Win32 RECT; Right and Bottom are edges, not sizes, so a
    ''' 100 x 20 box at (10, 5) is Left 10, Top 5, Right 110, Bottom 25.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Matches the Win32 SIZE that GetThemePartSize fills.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SIZE
        Public Width As Integer
        Public Height As Integer
    End Structure
#End Region

#Region " 列挙型 (vsstyle.h / uxtheme.h / winuser.h) "
    ''' <summary>
    ''' Part and state numbers are passed unchanged as iPartId and iStateId, so each value must stay
    ''' as the header defines it; gaps in a run are parts that are not listed.
    ''' </summary>
    Public Enum UxThemeToolBarParts As Integer
        TP_BUTTON = 1
        TP_SPLITBUTTON = 3
        TP_SPLITBUTTONDROPDOWN = 4
        TP_SEPARATOR = 5
    End Enum

    Public Enum UxThemeToolBarStates As Integer
        TS_NORMAL = 1
        TS_HOT = 2
        TS_PRESSED = 3
        TS_DISABLED = 4
        TS_CHECKED = 5
        TS_HOTCHECKED = 6
    End Enum

    Public Enum UxThemeTRACKBARParts As Integer
        TKP_TRACK = 1
        TKP_TRACKVERT = 2
        TKP_THUMB = 3
        TKP_THUMBBOTTOM = 4
        TKP_THUMBTOP = 5
        TKP_THUMBVERT = 6
        TKP_THUMBLEFT = 7
        TKP_THUMBRIGHT = 8
    End Enum

    Public Enum UxThemeTHUMBStates As Integer
        TUS_NORMAL = 1
        TUS_HOT = 2
        TUS_PRESSED = 3
        TUS_FOCUSED = 4
        TUS_DISABLED = 5
    End Enum

    Public Enum UxThemeComboBoxStates As Integer
        CBXS_NORMAL = 1
        CBXS_HOT = 2
        CBXS_PRESSED = 3
        CBXS_DISABLED = 4
    End Enum

    ''' <summary>
    ''' EDIT クラスのパーツ（EP_EDITTEXT = 1）
    ''' </summary>
    Public Enum UxThemeEDITTEXTParts As Integer
        ETP_EDITTEXT = 1
    End Enum

    Public Enum UxThemeEDITTEXTStates As Integer
        ETS_NORMAL = 1
        ETS_DISABLED = 4
        ETS_READONLY = 6
    End Enum

    ''' <summary>
    ''' Same value 1 as ETP_EDITTEXT under another name, so either can be passed as the edit part.
    ''' </summary>
    Public Enum UxThemeEDITStates As Integer
        EP_EDITTEXT = 1
    End Enum

    Public Enum UxThemeGLYPHStates As Integer
        GLPS_CLOSED = 1
        GLPS_OPENED = 2
    End Enum

    ''' <summary>
    ''' A tree view part that goes with the GLPS_CLOSED and GLPS_OPENED states of the expand glyph.
    ''' </summary>
    Public Enum UXGLYPHPARTS As Integer
        TVP_GLYPH = 2
    End Enum

    Public Enum BP_PARTS As Integer
        BP_PUSHBUTTON = 1
        BP_RADIOBUTTON = 2
        BP_CHECKBOX = 3
        BP_GROUPBOX = 4
    End Enum

    Public Enum HP_PARTS As Integer
        HP_HEADERITEM = 1
    End Enum

    ''' <summary>
    ''' Asks GetThemePartSize for the part's true size.
    ''' </summary>
    Public Enum THEMESIZE As Integer
        TS_TRUE = 1
    End Enum

    ''' <summary>
    ''' DrawText のフラグ（DT_ の名前と、短い名前の両方）
    ''' </summary>
    <Flags()> _
    Public Enum DrawTextFlags As Integer
        ''' <summary>
        ''' DT_TOP and DT_LEFT are zero, so they are the default and add nothing when combined with
        ''' Or; for example, CENTER Or VCENTER Or SINGLE_LINE is &amp;H25.
        ''' </summary>
        DT_TOP = &H0
        DT_LEFT = &H0
        DT_CENTER = &H1
        DT_RIGHT = &H2
        DT_VCENTER = &H4
        DT_BOTTOM = &H8
        DT_SINGLELINE = &H20
        DT_NOPREFIX = &H800
        DT_WORD_ELLIPSIS = &H40000
        ''' <summary>
        ''' The short names are aliases with the same values, so either spelling gives the same
        ''' flags.
        ''' </summary>
        TOP = DT_TOP
        LEFT = DT_LEFT
        CENTER = DT_CENTER
        RIGHT = DT_RIGHT
        VCENTER = DT_VCENTER
        BOTTOM = DT_BOTTOM
        SINGLE_LINE = DT_SINGLELINE
        WORD_ELLIPSIS = DT_WORD_ELLIPSIS
    End Enum

    ''' <summary>
    ''' DrawThemeText の dwTextFlags2
    ''' </summary>
    Public Enum DrawTextAdditionalFlags As Integer
        ''' <summary>
        ''' DrawThemeText is passed 0 here.
        ''' </summary>
        NULL = 0
    End Enum
#End Region

#Region " uxtheme.dll "
    ''' <summary>
    ''' This import and the next are Private and are reached only through IsSupported.
    ''' </summary>
    <DllImport("uxtheme.dll")> _
    Private Shared Function IsThemeActive() As Boolean
    End Function

    <DllImport("uxtheme.dll")> _
    Private Shared Function IsAppThemed() As Boolean
    End Function

    ''' <summary>
    ''' テーマが有効で、このアプリケーションに適用されているか？
    ''' uxtheme.dll がなければ DllNotFoundException（呼び出し側で捕捉）。
    ''' </summary>
    Public Shared Function IsSupported() As Boolean
        ' Both must be true, and AndAlso skips IsAppThemed when themes are off; themes active but
        ' the application not themed gives False.
        Return IsThemeActive() AndAlso IsAppThemed()
    End Function

    ''' <summary>
    ''' Returns a zero handle when no theme data matches the class list; a non-zero handle must
    ''' later be released with CloseThemeData.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function OpenThemeData(ByVal hwnd As IntPtr, ByVal pszClassList As String) As IntPtr
    End Function

    <DllImport("uxtheme.dll")> _
    Public Shared Function CloseThemeData(ByVal hTheme As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Rectangles are passed ByRef so the native side gets RECT pointers; the Integer result is an
    ''' HRESULT, where 0 means success.
    ''' </summary>
    <DllImport("uxtheme.dll")> _
    Public Shared Function DrawThemeBackground(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByRef pClipRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll")> _
    Public Shared Function DrawThemeParentBackground(ByVal hwnd As IntPtr, ByVal hdc As IntPtr, ByRef prc As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll")> _
    Public Shared Function GetThemeBackgroundContentRect(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pBoundingRect As RECT, ByRef pContentRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' CharSet.Unicode marshals the text as UTF-16, which uxtheme expects; an iCharCount of -1
    ''' means the string is null-terminated.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeText(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlags As Integer, ByVal dwTextFlags2 As Integer, ByRef pRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function GetThemeTextExtent(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlags As Integer, ByRef pBoundingRect As RECT, ByRef pExtentRect As RECT) As Integer
    End Function

    <DllImport("uxtheme.dll")> _
    Public Shared Function GetThemePartSize(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef prc As RECT, ByVal eSize As THEMESIZE, ByRef psz As SIZE) As Integer
    End Function
#End Region

#Region " gdi32.dll "
    ''' <summary>
    ''' Returns the previously selected object, which must be selected back into the DC before the
    ''' new object is freed with DeleteObject.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr
    End Function

    <DllImport("gdi32.dll")> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
#End Region

End Class
