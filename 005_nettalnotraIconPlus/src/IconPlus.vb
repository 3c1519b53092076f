' Fetches Windows icons as managed Icon objects from three sources: the shell's icon for a file
' path, the DefaultIcon entry registered for a file extension, and numbered icons inside
' shell32.dll. Each of these ends in IconFromHandle, which clones the native handle into a managed
' Icon and destroys the native one, so callers get Nothing when no handle came back.
' GetAlphaIconBitmap turns an icon's color bitmap into a 32bppArgb bitmap so its per-pixel alpha
' is kept. ColorDepth reads the display's bits per pixel on first use and caches the result.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports System.Runtime.InteropServices
Imports System.IO

Public Class IconPlus
    ''' <summary>
    ''' Small and Large pick the small or large icon, while System asks SHGetFileInfo for the shell
    ''' icon size and is treated as Large by the extraction methods.
    ''' </summary>
    Public Enum IconSize
        Small
        Large
        System
    End Enum

    ''' <summary>
    ''' The layout must match the native SHFILEINFO so that SHGetFileInfo can fill it, and the fixed
    ''' string lengths set the size passed as cbFileInfo.
    ''' </summary>
    Private Structure SHFileInfo
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
    End Structure

    ''' <summary>
    ''' Filled by GetIconInfo, and both bitmap handles belong to the caller, who must delete them.
    ''' </summary>
    Private Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    ' ================================================================================
    ' Get the actual color depth of the system
    ' ================================================================================
    Public Const BITSPIXEL As Integer = 12
    ''' <summary>
    ''' These are GetDeviceCaps indexes, and the total depth is bits per pixel times planes.
    ''' </summary>
    Public Const PLANES As Integer = 14

    ''' <summary>
    ''' Holds a valid value only once blnColorDepth is True, and the cache is per instance, so each
    ''' IconPlus object queries the display once.
    ''' </summary>
    Private intColorDepth As Integer
    Private blnColorDepth As Boolean = False

    <DllImport("Gdi32", CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("Gdi32", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function CreateDC(ByVal lpszDriver As String, ByVal lpszDeviceName As String, ByVal lpszOutput As String, ByVal devMode As IntPtr) As IntPtr
    End Function

    <DllImport("Gdi32", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Creates a device context for the whole display and multiplies bits per pixel by colour
    ''' planes, so 32 bits on 1 plane gives 32. It then deletes the context and caches the result.
    ''' </summary>
    Public ReadOnly Property ColorDepth() As Integer
        Get
            Dim hDC As IntPtr
            Dim lngColorBit As Integer

            If Not blnColorDepth Then
                hDC = CreateDC("DISPLAY", Nothing, Nothing, IntPtr.Zero)
                lngColorBit = GetDeviceCaps(hDC, BITSPIXEL)
                lngColorBit = lngColorBit * GetDeviceCaps(hDC, PLANES)
                ' The context is deleted before the cached value is stored so no GDI handle
                ' outlives the query.
                DeleteDC(hDC)

                intColorDepth = lngColorBit

                blnColorDepth = True
            End If

            Return intColorDepth
        End Get
    End Property
    ' ================================================================================
    ' Get the actual color depth of the system
    ' ================================================================================

    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_SMALLICON As Integer = &H1
    Private Const SHGFI_LARGEICON As Integer = &H0
    Private Const SHGFI_SHELLICONSIZE As Integer = &H4
    Private Const SHGFI_LINKOVERLAY As Integer = &H8000

    Private Const EXE_EXTENSION As String = ".EXE"

    ''' <summary>
    ''' This and the next declaration bind the same ExtractIconEx entry point, and in each one only
    ''' the array argument receives a handle while the other slot is passed as a null pointer.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="ExtractIconEx", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function ExtractSmallIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByVal phiconLarge As IntPtr, ByVal phiconSmall() As IntPtr, ByVal nIcons As Integer) As Boolean
    End Function

    <DllImport("shell32.dll", EntryPoint:="ExtractIconEx", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function ExtractLargeIconEx(ByVal lpszFile As String, ByVal nIconIndex As Integer, ByVal phiconLarge() As IntPtr, ByVal phiconSmall As IntPtr, ByVal nIcons As Integer) As Boolean
    End Function

    <DllImport("user32", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    <DllImport("Gdi32", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    <DllImport("user32", CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function GetIconInfo(ByVal hIcon As IntPtr, ByRef piconinfo As ICONINFO) As Boolean
    End Function

    ''' <summary>
    ''' Declared Auto so the string fields of SHFileInfo marshal in the same character set as the
    ''' function variant that is called.
    ''' </summary>
    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFileInfo, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr

    <DllImport("shell32.dll")> _
    Private Shared Function ExtractAssociatedIcon(ByVal hInst As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal lpIconPath As String, ByRef lpiIcon As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Reinterprets the locked source bits as 32bppArgb without converting them, using the stride
    ''' from the lock so that rows line up. The caller still owns bmSource.
    ''' </summary>
    Private Shared Function FixAlphaBitmap(ByVal bmSource As Bitmap) As Bitmap
        Dim rectangle As New Rectangle(0, 0, bmSource.Width, bmSource.Height)
        Dim bmParent As BitmapData = bmSource.LockBits(rectangle, ImageLockMode.ReadOnly, bmSource.PixelFormat)
        ' Reading the same pixel bytes as 32bppArgb makes the fourth byte of each pixel count as
        ' alpha, so transparent areas stay transparent.
        ' The copy is made while the bits are still locked, so the result owns its own pixels.
        Dim bmTarget As Bitmap
        Using bmAlpha As New Bitmap(bmParent.Width, bmParent.Height, bmParent.Stride, PixelFormat.Format32bppArgb, bmParent.Scan0)
            bmTarget = New Bitmap(bmAlpha)
        End Using

        ' Unlocking only after the wrapper is disposed keeps Scan0 valid for the wrapper's whole
        ' lifetime.
        bmSource.UnlockBits(bmParent)

        Return bmTarget
    End Function

    ''' <summary>
    ''' Takes the icon's color and mask bitmaps from its handle, turns the color one into a managed
    ''' Bitmap, deletes both GDI bitmaps, and re-reads the pixels as ARGB through FixAlphaBitmap.
    ''' The caller owns the returned bitmap, and the Icon passed in is not disposed.
    ''' </summary>
    Public Shared Function GetAlphaIconBitmap(ByVal Icon As Icon) As Bitmap
        Dim bmpColor As IntPtr
        Dim hIcon As IntPtr = New IntPtr()
        Dim bmTemp As Bitmap

        hIcon = Icon.Handle

        Dim ii As ICONINFO = New ICONINFO()

        GetIconInfo(hIcon, ii)

        bmpColor = ii.hbmColor

        ' FromHbitmap copies the pixels, which is why the native bitmap can be deleted right
        ' after.
        bmTemp = System.Drawing.Bitmap.FromHbitmap(bmpColor)

        ' GetIconInfo hands over two bitmaps, which are GDI objects and not icons.
        DeleteObject(bmpColor)
        DeleteObject(ii.hbmMask)

        Dim bmAlpha As Bitmap = FixAlphaBitmap(bmTemp)
        ' The intermediate bitmap can go because FixAlphaBitmap returned an independent copy.
        bmTemp.Dispose()
        Return bmAlpha
    End Function

    ''' <summary>
    ''' Copies the icon into one that owns its handle and destroys the given handle. A zero handle,
    ''' left when the file or index has no icon, gives Nothing.
    ''' </summary>
    Private Shared Function IconFromHandle(ByVal hIcon As IntPtr) As Icon
        If hIcon = IntPtr.Zero Then Return Nothing
        ' Clone gives an Icon with its own handle, and since the FromHandle wrapper does not own
        ' hIcon, destroying it next leaves the clone usable.
        Dim icoCopy As Icon = CType(Icon.FromHandle(hIcon).Clone(), Icon)
        DestroyIcon(hIcon)
        Return icoCopy
    End Function

    ''' <summary>
    ''' Asks the shell for the icon it shows for FileName, and Small, for example, sends SHGFI_ICON
    ''' Or SHGFI_SMALLICON, which is &amp;H101. The handle is read from the filled structure, so a
    ''' failed call leaves hIcon zero and the method returns Nothing.
    ''' </summary>
    Public Shared Function GetAssociatedIcon(ByVal FileName As String, Optional ByVal size As IconSize = IconSize.System) As Icon
        Dim SHFileInfo As New SHFileInfo()
        Dim nRet As IntPtr

        Select Case size
            Case IconSize.Small
                nRet = SHGetFileInfo(FileName, 0, SHFileInfo, System.Runtime.InteropServices.Marshal.SizeOf(SHFileInfo), SHGFI_ICON Or SHGFI_SMALLICON)
            Case IconSize.Large
                nRet = SHGetFileInfo(FileName, 0, SHFileInfo, System.Runtime.InteropServices.Marshal.SizeOf(SHFileInfo), SHGFI_ICON)
            Case IconSize.System
                nRet = SHGetFileInfo(FileName, 0, SHFileInfo, System.Runtime.InteropServices.Marshal.SizeOf(SHFileInfo), SHGFI_ICON Or SHGFI_SHELLICONSIZE)
        End Select

        Return IconFromHandle(SHFileInfo.hIcon)
    End Function

    ''' <summary>
    ''' Resolves an extension such as .txt through the registry to a DefaultIcon string, splits that
    ''' into a file and an index, and extracts one icon of the requested size. It returns Nothing
    ''' for .EXE in any letter case, for unregistered extensions and when the icon file is missing.
    ''' </summary>
    Public Shared Function GetExtensionsIcon(ByVal Extension As String, Optional ByVal size As IconSize = IconSize.System) As Icon
        If Extension.ToUpper.Equals(EXE_EXTENSION) Then
            Return Nothing
        End If

        Dim ExtensionsIconPath As String

        ExtensionsIconPath = GetExtensionsIconPath(Extension)

        If ExtensionsIconPath Is Nothing Then
            Return Nothing
        End If

        Dim ExtensionsIconIndex As Integer
        ' A value like app.dll,2 splits at the first comma into file app.dll and index 2, and
        ' without a comma the index is 0.
        Dim CommaPosition As Integer = ExtensionsIconPath.IndexOf(",")
        Dim ExtensionsIconFileName As String

        If CommaPosition < 0 Then
            ExtensionsIconFileName = ExtensionsIconPath
            ExtensionsIconIndex = 0
        Else
            ExtensionsIconFileName = ExtensionsIconPath.Substring(0, CommaPosition)
            ' CType converts the text after the comma, so text that is not a number throws an
            ' InvalidCastException instead of returning Nothing.
            ExtensionsIconIndex = CType(ExtensionsIconPath.Substring(CommaPosition + 1), Integer)
        End If

        If File.Exists(ExtensionsIconFileName) = False Then
            Return Nothing
        End If

        ' This one-element array receives the single extracted handle, and because it starts at
        ' zero, IconFromHandle returns Nothing if extraction yields nothing.
        Dim ExtensionsIconHandle() As IntPtr = {New IntPtr()}

        Select Case size
            Case IconSize.Small
                ExtractSmallIconEx(ExtensionsIconFileName, ExtensionsIconIndex, IntPtr.Zero, ExtensionsIconHandle, 1)
            Case IconSize.Large, IconSize.System
                ExtractLargeIconEx(ExtensionsIconFileName, ExtensionsIconIndex, ExtensionsIconHandle, IntPtr.Zero, 1)
        End Select

        Return IconFromHandle(ExtensionsIconHandle(0))
    End Function

    ''' <summary>
    ''' Makes two lookups under HKEY_CLASSES_ROOT, where the extension key's default value names a
    ''' ProgID and the default value of that ProgID's DefaultIcon subkey is returned. A missing key
    ''' or an empty ProgID gives Nothing.
    ''' </summary>
    Private Shared Function GetExtensionsIconPath(ByVal Extension As String) As String
        Dim regKey, regVersion As RegistryKey

        regKey = ClassesRoot.OpenSubKey(Extension, False)
        If regKey Is Nothing Then
            Return Nothing
        End If

        Dim ProgId As String = CType(regKey.GetValue(""), String)
        If ProgId Is Nothing OrElse ProgId.Length = 0 Then
            Return Nothing
        End If

        regVersion = ClassesRoot.OpenSubKey(ProgId, False)
        If regVersion Is Nothing Then
            Return Nothing
        End If

        regKey = regVersion.OpenSubKey("DefaultIcon")
        If regKey Is Nothing Then
            Return Nothing
        End If

        Return CType(regKey.GetValue(""), String)
    End Function

    ''' <summary>
    ''' Extracts icon number iconindex from shell32.dll at small or large size, treating System as
    ''' Large, and returns Nothing if no icon was extracted.
    ''' </summary>
    Public Shared Function GetShellIcon(ByVal iconindex As Integer, Optional ByVal size As IconSize = IconSize.System) As Icon
        Const IconFile As String = "shell32.dll"
        Dim ShellIconHandle() As IntPtr = {New IntPtr()}

        Select Case size
            Case IconSize.Small
                ExtractSmallIconEx(IconFile, iconindex, IntPtr.Zero, ShellIconHandle, 1)
            Case IconSize.Large, IconSize.System
                ExtractLargeIconEx(IconFile, iconindex, ShellIconHandle, IntPtr.Zero, 1)
        End Select

        Return IconFromHandle(ShellIconHandle(0))
    End Function
End Class
