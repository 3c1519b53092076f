' Wraps the SHLWAPI SHAutoComplete call so that a TextBox, or the edit part of a ComboBox, gets
' shell autocompletion in one call. The Start overloads accept flags either as a raw Integer or as
' AutoCompleteOptions, whose values match the SHACF_ constants. For combo boxes, the child EDIT
' window is first located with FindWindowEx, and ManuallyAutoComplete reuses that lookup.
Namespace AutoComplete

    ''' <summary>
    ''' 本機能は SHLWAPI.DLL が提供する、Shell 拡張機能を利用します。
    ''' 動作保証がないため、運用の際は、SHLWAPI.DLL のバージョンアップに
    ''' 注意の後、使用してください。
    ''' 
    ''' SHLWAPI.DLL は、「MSWord 97 および、Internet Explorer 4 」付属の
    ''' 「shlwapi.dll 」以降のバージョンを使用してください。
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ShellAutoComplete

        ''' <summary>
        ''' Same bit values as the SHACF_ constants below; URLAll is URLHistory Or
        ''' URLMostRecentlyUsed, 2 Or 4 = 6.
        ''' </summary>
        <Flags()> _
        Public Enum AutoCompleteOptions
            DefaultSetting = &H0
            FileSystem = &H1
            URLAll = &H6
            URLHistory = &H2
            URLMostRecentlyUsed = &H4
            UserTab = &H8
            FileSystemOnly = &H10
            AutoSuggestForceON = &H10000000
            AutoSuggestForceOFF = &H20000000
            AutoAppendForceON = &H40000000
            AutoAppendForceOFF = &H80000000
        End Enum
        Public Const SHACF_DEFAULT = &H0
        Public Const SHACF_FILESYSTEM = &H1
        ''' <summary>
        ''' Refers to constants declared after it, which VB resolves; the value is &amp;H2 Or
        ''' &amp;H4 = &amp;H6.
        ''' </summary>
        Public Const SHACF_URLALL = (SHACF_URLHISTORY Or SHACF_URLMRU)
        Public Const SHACF_URLHISTORY = &H2
        Public Const SHACF_URLMRU = &H4
        Public Const SHACF_USETAB = &H8
        Public Const SHACF_FILESYS_ONLY = &H10
        ' Windows XPII 以降 ?
        Public Const SHACF_AUTOSUGGEST_FORCE_ON = &H10000000
        Public Const SHACF_AUTOSUGGEST_FORCE_OFF = &H20000000
        Public Const SHACF_AUTOAPPEND_FORCE_ON = &H40000000
        Public Const SHACF_AUTOAPPEND_FORCE_OFF = &H80000000

        ''' <summary>
        ''' Returns an HRESULT, which every Start overload discards.
        ''' </summary>
        Public Declare Function SHAutoComplete Lib "SHLWAPI.DLL" ( _
                               ByVal hwndEdit As IntPtr, _
                               ByVal dwFlags As Integer) _
                               As Integer

        ''' <summary>
        ''' ANSI entry point; the window class is matched by name, and IntPtr.Zero for the window
        ''' name accepts any title.
        ''' </summary>
        Public Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" ( _
                               ByVal hwndParent As IntPtr, _
                               ByVal hwndChildAfter As IntPtr, _
                               ByVal lpszClass As String, _
                               ByVal lpszWindow As IntPtr) _
                               As IntPtr


        ''' <summary>
        ''' Declared without a return type, so it returns Object and always yields Nothing; the
        ''' result of SHAutoComplete is ignored.
        ''' </summary>
        Public Shared Function Start(ByRef textbox As TextBox, ByVal dwFlags As Integer)
            SHAutoComplete(textbox.Handle, dwFlags)
        End Function        ' Simple TextBox に対するオートインテリセンス（オートコンプリート）開始

        Public Shared Function Start(ByRef textbox As TextBox, ByVal dwFlags As AutoCompleteOptions)
            SHAutoComplete(textbox.Handle, dwFlags)
        End Function        ' Simple TextBox に対するオートインテリセンス（オートコンプリート）開始

        Public Shared Function Start(ByRef combobox As ComboBox, ByVal dwFlags As Integer)
            SHAutoComplete(GetComboBoxEditAreaHandle(combobox), dwFlags)
        End Function        ' Combo Box に対するオートインテリセンス（オートコンプリート）開始

        Public Shared Function Start(ByRef combobox As ComboBox, ByVal dwFlags As AutoCompleteOptions)
            SHAutoComplete(GetComboBoxEditAreaHandle(combobox), dwFlags)
        End Function        ' Combo Box に対するオートインテリセンス（オートコンプリート）開始

        ''' <summary>
        ''' Takes the first child window of class EDIT after IntPtr.Zero, meaning the first such
        ''' child, and throws when none exists rather than returning a zero handle.
        ''' </summary>
        Public Shared Function GetComboBoxEditAreaHandle(ByRef combobox As ComboBox) As IntPtr
            Dim ComboBoxHandle As IntPtr = combobox.Handle
            Dim EditAreaHandle As IntPtr

            EditAreaHandle = FindWindowEx(ComboBoxHandle _
                               , System.IntPtr.Zero _
                               , "EDIT" _
                               , System.IntPtr.Zero)
            If EditAreaHandle.Equals(System.IntPtr.Zero) Then
                Throw New Exception("ComboBox に編集可能領域が見つかりません")
            End If
            Return EditAreaHandle
        End Function

    End Class

End Namespace
