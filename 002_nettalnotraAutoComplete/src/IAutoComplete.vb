' Declares the shell autocomplete COM interfaces as IUnknown-based imports, so a managed caller
' can cast shell-created objects to them and call their methods by slot. Every method carries
' PreserveSig, so each returns its HRESULT as an Integer instead of raising an exception.
' ManuallyAutoComplete uses IAutoComplete2 to attach a list source to an edit window, and IObjMgr
' to combine several sources.
Imports System.Runtime.InteropServices

<ComImport(), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("00BB2762-6A77-11D0-A535-00C04FD7D062")> _
Public Interface IAutoComplete

    ''' <summary>
    ''' Method order must match the native interface layout, because calls through an IUnknown
    ''' interface go by slot position, not by name.
    ''' </summary>
    <PreserveSig()> Function _
    Init(ByVal hwndEdit As IntPtr, _
         <MarshalAs(UnmanagedType.IUnknown)> ByVal punkACL As Object, _
         <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszRegKeyPath As String, _
         <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszQuickComplete As String) As Integer

    <PreserveSig()> Function _
    Enable(ByVal fEnable As Integer) As Integer

End Interface

<ComImport(), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("EAC04BC0-3791-11D2-BB95-0060977B464C")> _
Public Interface IAutoComplete2

    <PreserveSig()> Function _
    Init(ByVal hwndEdit As IntPtr, _
         <MarshalAs(UnmanagedType.IUnknown)> ByVal punkACL As Object, _
         <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszRegKeyPath As String, _
         <MarshalAs(UnmanagedType.LPWStr)> ByVal pwszQuickComplete As String) As Integer

    <PreserveSig()> Function _
    Enable(ByVal fEnable As Integer) As Integer

    ''' <summary>
    ''' Init and Enable are repeated ahead of these because IAutoComplete2 extends IAutoComplete,
    ''' and a ComImport interface does not inherit slots from a base declaration.
    ''' </summary>
    <PreserveSig()> Function _
    SetOptions(ByVal dwFlag As UInteger) As Integer

    <PreserveSig()> Function _
    GetOptions(ByRef pdwFlag As UInteger) As Integer

End Interface

<ComImport(), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("77A130B0-94FD-11D0-A544-00C04FD7D062")> _
Public Interface IACList

    <PreserveSig()> Function _
    Expand(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszExpand As String) As Integer

End Interface

<ComImport(), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("470141A0-5186-11D2-BBB6-0060977B464C")> _
Public Interface IACList2

    <PreserveSig()> Function _
    SetOptions(ByVal dwFlag As UInteger) As Integer

    <PreserveSig()> Function _
    GetOptions(ByRef pdwFlag As UInteger) As Integer

End Interface

<ComImport(), _
InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
Guid("00BB2761-6A77-11D0-A535-00C04FD7D062")> _
Public Interface IObjMgr

    ''' <summary>
    ''' Append adds one list source to a multi-source object.
    ''' </summary>
    <PreserveSig()> Function _
    Append(<MarshalAs(UnmanagedType.IUnknown)> ByVal punk As Object) As Integer

    <PreserveSig()> Function _
    Remove(<MarshalAs(UnmanagedType.IUnknown)> ByVal punk As Object) As Integer

End Interface
