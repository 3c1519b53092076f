' Declares a COM interface imported by its GUID as IUnknown-based, whose single method takes a
' wide-character string and, through PreserveSig, returns the raw HRESULT as an Integer.
Option Strict On

Imports System.Runtime.InteropServices

Namespace AutoComplete
    ''' <summary>
    ''' 内容候補を取得する為のインターフェイス
    ''' </summary>
    <ComImportAttribute(), _
    Guid("77A130B0-94FD-11D0-A544-00C04FD7D062"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IACList
        <PreserveSig()> _
            Function Expand( _
                <MarshalAs(UnmanagedType.LPWStr)> ByVal pszExpand As String) _
                As Integer
    End Interface
End Namespace
