Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace IconPlus
''' <summary>
''' The colour depth is cached per instance; all icon methods are Shared and need no instance.
''' </summary>
Public Class IconPlus
    ' These definitions are used with the GetDeviceCaps()
    ' function to determine the color depth of the system. 
    Public Const BITSPIXEL As Integer = 12
    Public Const PLANES As Integer = 14

    ' / uFlags for SHGetFileInfo 

    Private Const SHGFI_ICON As Integer = &H100
    ' get icon 
    Private Const SHGFI_SMALLICON As Integer = &H1
    ' get small icon 
    Private Const SHGFI_LARGEICON As Integer = &H0
    ' get large icon 
    Private Const SHGFI_SHELLICONSIZE As Integer = &H4
    Private Const SHGFI_LINKOVERLAY As Integer = &H8000
    ' put a link overlay on icon 
    Private intColorDepth As Integer
    Private blnColorDepth As Boolean = False

    ' Extension for executable program.
    ' Becouse this class can't get the icon for executable program.not
    Private Const EXE_EXTENSION As String = ".EXE"

    ''' <summary>
    ''' The field order and the fixed 260 and 80 character buffers match the native SHFILEINFO,
    ''' whose size is passed to SHGetFileInfo through Marshal.SizeOf.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure SHFileInfo
        Public hIcon As IntPtr
        ' : icon 
        Public iIcon As Integer
        ' : icoIndex 
        Public dwAttributes As Integer
        ' : SFGAO_ flags 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

    ''' <summary>
    ''' GetIconInfo fills this by position, so the field order must stay as it is.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    ' Get the current color depth of the screen
    Public ReadOnly Property ColorDepth() As Integer
        Get
            ' The depth is read from the display only on the first call and then cached in this
            ' instance, so a later change of display mode is not seen here.
            If Not blnColorDepth Then
                Dim cDepth As Integer
                Dim hDC As IntPtr
                hDC = CreateDC("DISPLAY", Nothing, Nothing, IntPtr.Zero)
                cDepth = GetDeviceCaps(hDC, BITSPIXEL)
                ' Total depth is bits per pixel times colour planes; for example, 8 bits on 1
                ' plane gives 8, and 4 bits on 4 planes gives 16.
                cDepth *= GetDeviceCaps(hDC, PLANES)
                ' The device context is created above and is released here on every pass through
                ' this block.
                DeleteDC(hDC)
                intColorDepth = cDepth
                blnColorDepth = True
            End If
            Return intColorDepth
        End Get
    End Property

    <DllImport("Gdi32", EntryPoint:="GetDeviceCaps", SetLastError:=False, _
      ExactSpelling:=False, CallingConvention:= _
      CallingConvention.StdCall)> Public Shared Function GetDeviceCaps(ByVal hDC As IntPtr, _
      ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("Gdi32", EntryPoint:="CreateDC", SetLastError:=False, CharSet:=CharSet _
      .Auto, ExactSpelling:=False, CallingConvention:=CallingConvention.StdCall)> Private Shared _
    Function CreateDC(ByVal lpszDriver As String, ByVal lpszDeviceName As String, _
    ByVal lpszOutput As String, ByVal devMode As IntPtr) As IntPtr
    End Function

    <DllImport("Gdi32", EntryPoint:="DeleteDC", SetLastError:=False, _
      ExactSpelling:=False, CallingConvention:=CallingConvention.StdCall)> Private _
    Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' This entry point is declared twice so one handle array can fill either the large or the
    ''' small slot, with IntPtr.Zero passed for the other.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ExtractIconEx", CallingConvention:= _
    CallingConvention.StdCall)> Private Shared Function ExtractSmallIconEx(ByVal lpszFile As String, _
    ByVal nIconIndex As Integer, ByVal phiconLarge As IntPtr, ByVal phiconSmall() As IntPtr, _
    ByVal nIcons As Integer) As Boolean
    End Function

    <DllImport("shell32.dll", EntryPoint:="ExtractIconEx", CallingConvention:= _
    CallingConvention.StdCall)> Private Shared Function ExtractLargeIconEx(ByVal lpszFile As String, _
    ByVal nIconIndex As Integer, ByVal phiconLarge() As IntPtr, ByVal phiconSmall As IntPtr, _
     ByVal nIcons As Integer) As Boolean
    End Function

    <DllImport("user32", EntryPoint:="DestroyIcon", _
    CallingConvention:=CallingConvention.StdCall)> Private Shared Function DestroyIcon(ByVal _
    hIcon As IntPtr) As Boolean
    End Function

    <DllImport("Gdi32", EntryPoint:="DeleteObject", _
    CallingConvention:=CallingConvention.StdCall)> Private Shared Function DeleteObject(ByVal _
    hObject As IntPtr) As Boolean
    End Function

    <DllImport("user32", EntryPoint:="GetIconInfo", _
    CallingConvention:=CallingConvention.StdCall)> Private Shared Function GetIconInfo(ByVal hIcon _
    As IntPtr, ByRef piconinfo As ICONINFO) As Boolean
    End Function

    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" ( _
    ByVal pszPath As String, _
    ByVal dwFileAttributes As Integer, _
    ByRef psfi As SHFileInfo, _
    ByVal cbFileInfo As Integer, _
    ByVal uFlags As Integer) As IntPtr

    <DllImport("shell32.dll")> Private Shared Function ExtractAssociatedIcon(ByVal hInst As IntPtr, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpIconPath As String, ByRef lpiIcon As Integer) As IntPtr
    End Function

    Private Shared Function FixAlphaBitmap(ByVal bmSource As Bitmap) As Bitmap
        Dim rectLock As New Rectangle(0, 0, bmSource.Width, bmSource.Height)
        Dim data As System.Drawing.Imaging.BitmapData = bmSource.LockBits(rectLock, Drawing.Imaging.ImageLockMode.ReadOnly, bmSource.PixelFormat)
        ' This reads the source pixels as 32-bit ARGB so the alpha byte of each pixel acts as
        ' transparency; the source must therefore hold 4 bytes per pixel. The copy is made while
        ' the bits are still locked, so the result owns its own pixels.
        Dim bitmap As Drawing.Bitmap
        Using bmAlpha As New Drawing.Bitmap(data.Width, data.Height, data.Stride, System.Drawing.Imaging.PixelFormat.Format32bppArgb, data.Scan0)
            bitmap = New Drawing.Bitmap(bmAlpha)
        End Using
        bmSource.UnlockBits(data)
        Return bitmap
    End Function

    Public Shared Function GetAlphaIconBitmap(ByVal Icon As System.Drawing.Icon) As Bitmap
        Dim bm As Bitmap
        Dim bm_Mask As IntPtr
        Dim hIcon As IntPtr = Nothing

        hIcon = Icon.Handle
        Dim iInfo As New ICONINFO()
        GetIconInfo(hIcon, iInfo)
        ' The colour bitmap is what gets converted, not the mask, so any transparency in the
        ' result comes from its alpha channel alone.
        bm_Mask = iInfo.hbmColor
        bm = Bitmap.FromHbitmap(bm_Mask)
        ' GetIconInfo hands over two bitmaps, which are GDI objects and not icons.
        DeleteObject(bm_Mask)
        DeleteObject(iInfo.hbmMask)
        Dim bmAlpha As Bitmap = FixAlphaBitmap(bm)
        bm.Dispose()
        Return bmAlpha

    End Function


    ''' <summary>
    ''' Copies the icon into one that owns its handle and destroys the given handle. A zero handle,
    ''' left when the file or index has no icon, gives Nothing.
    ''' </summary>
    Private Shared Function IconFromHandle(ByVal hIcon As IntPtr) As System.Drawing.Icon
        If hIcon = IntPtr.Zero Then Return Nothing
        Dim ic As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon).Clone()
        DestroyIcon(hIcon)
        Return ic
    End Function

    ''' <summary> 
    ''' Describes requested icon size 
    ''' </summary> 
    Public Enum IconSize As Integer
        ''' <summary> 
        ''' Small icon 
        ''' </summary> 
        Small
        ''' <summary> 
        ''' Large icon 
        ''' </summary> 
        Large
        ''' <summary> 
        ''' OS Standart icon size. 
        ''' </summary> 
        System
    End Enum

    ''' <summary> 
    ''' Gets file or object associated icon 
    ''' </summary> 
    ''' <param name="FileName">File name or object name</param> 
    ''' <param name="size">Icon size, one of IconSize values</param> 
    Public Shared Function GetAssociatedIcon(ByVal FileName As String,
        Optional ByVal size As IconSize = IconSize.System) As System.Drawing.Icon
        Dim iHandle As IntPtr
        Dim sfi As New SHFileInfo
        ' Each size adds one size flag to SHGFI_ICON; a value outside the enum makes no call and
        ' leaves sfi.hIcon unset.
        Select Case size
            Case IconSize.Small
                iHandle = SHGetFileInfo(FileName, 0, sfi, Marshal.SizeOf(sfi), SHGFI_ICON Or SHGFI_SMALLICON)
            Case IconSize.Large
                iHandle = SHGetFileInfo(FileName, 0, sfi, Marshal.SizeOf(sfi), SHGFI_ICON Or SHGFI_LARGEICON)
            Case IconSize.System
                iHandle = SHGetFileInfo(FileName, 0, sfi, Marshal.SizeOf(sfi), SHGFI_ICON Or SHGFI_SHELLICONSIZE)
        End Select
        ' The icon handle comes from sfi.hIcon as filled by SHGetFileInfo; iHandle is not used.
        Dim ic As System.Drawing.Icon = IconFromHandle(sfi.hIcon)
        Return ic
    End Function

    ''' <summary> 
    ''' Gets Open With icon 
    ''' </summary> 
    ''' <param name="Extension">File extension</param> 
    ''' <param name="size">Icon size, one of IconsSize values</param> 
    ''' <returns>Associated icon, nothing if don-t exists.</returns> 
    ''' <remarks>This function can-not get the icon for executable file.</remarks> 
    Public Shared Function GetExtensionsIcon(ByVal Extension As String, _
    Optional ByVal size As IconSize = IconSize.System) As System.Drawing.Icon
        ' This one-slot array receives the single handle requested with nIcons = 1.
        Dim sHandles(0) As IntPtr
        Dim nIndex As Integer
        Dim sIcon As String
        Dim sFile As String
        Dim nPos As Integer
        Dim _icon As System.Drawing.Icon
        ' The upper-cased extension is compared, so ".exe" and ".Exe" also return Nothing; the
        ' extension must include its leading dot to match here and in the registry.
        If Extension.ToUpper.Equals(EXE_EXTENSION) Then Return Nothing
        sIcon = GetExtensionsIconPath(Extension)
        If sIcon Is Nothing Then Return Nothing
        ' A DefaultIcon value is either "file" or "file,index"; for example, "app.dll,3" gives
        ' file "app.dll" and index 3.
        nPos = sIcon.IndexOf(",")
        If nPos < 0 Then
            sFile = sIcon
            nIndex = 0
        Else
            sFile = sIcon.Substring(0, nPos)
            ' The text after the comma is converted to Integer implicitly, so non-numeric text
            ' there throws.
            nIndex = sIcon.Substring(nPos + 1)
        End If
        If Not System.IO.File.Exists(sFile) Then Return Nothing
        Select Case size
            Case IconSize.Small
                ExtractSmallIconEx(sFile, nIndex, IntPtr.Zero, sHandles, 1)
            ' System is served with the large icon, because ExtractIconEx has only the large and
            ' small slots.
            Case IconSize.Large, IconSize.System
                ExtractLargeIconEx(sFile, nIndex, sHandles, IntPtr.Zero, 1)
        End Select
        _icon = IconFromHandle(sHandles _
        (0))
        Return _icon
    End Function

    ''' <summary> 
    ''' Gets icon path from registry 
    ''' </summary> 
    ''' <param name="Extension">File extension</param> 
    ''' <returns>Icon path</returns> 
    Private Shared Function GetExtensionsIconPath(ByVal Extension As String) As _
    String
        Dim regExtension As RegistryKey
        Dim regInfo As RegistryKey
        Dim sIconPath As String
        ' Lookup chain: the extension key's default value names a class key, and that key's
        ' DefaultIcon default value holds the icon location; any missing link returns Nothing.
        regExtension = Registry.ClassesRoot.OpenSubKey(Extension, False)
        If regExtension Is Nothing Then Return Nothing
        regInfo = Registry.ClassesRoot.OpenSubKey(regExtension.GetValue(""), _
        False)
        If regInfo Is Nothing Then Return Nothing
        regExtension = regInfo.OpenSubKey("DefaultIcon")
        If regExtension Is Nothing Then Return Nothing
        sIconPath = regExtension.GetValue("")
        Return sIconPath
    End Function

    ''' <summary> 
    ''' Gets shell32.dll icon 
    ''' </summary> 
    ''' <param name="iconindex">Icon index</param> 
    ''' <param name="size">Icon size, use one of IconSize enumeration</param> 
    ''' <returns>The icon</returns> 
    Public Shared Function GetShellIcon(ByVal iconindex As Integer, _
    Optional ByVal size As IconSize = IconSize.System) As System.Drawing.Icon
        Dim sHandles(0) As IntPtr
        Select Case size
            Case IconSize.Small
                ' The index counts icons inside shell32.dll from zero.
                ExtractSmallIconEx("shell32.dll", iconindex, IntPtr.Zero, sHandles, 1)
            Case IconSize.Large, IconSize.System
                ExtractLargeIconEx("shell32.dll", iconindex, sHandles, IntPtr.Zero, 1)
        End Select
        Return IconFromHandle(sHandles(0))
    End Function
End Class

End Namespace
