' Declares an IUnknown-based COM interface, imported by its GUID, that writes and reads a 32-bit
' option flag word; PreserveSig makes both methods return HRESULT codes instead of raising
' exceptions.
Option Strict On

Imports System.Runtime.InteropServices

Namespace AutoComplete
    ''' <summary>
    ''' オートコンプリートの開始点を設定するインタフェース
    ''' </summary>
    <ComImportAttribute(), _
    Guid("470141A0-5186-11D2-BBB6-0060977B464C"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IACList2
        <PreserveSig()> _
            Function SetOptions(ByVal dwFlag As UInt32) As Integer

        <PreserveSig()> _
            Function GetOptions(ByRef pdwFlag As UInt32) As Integer
    End Interface
End Namespace
