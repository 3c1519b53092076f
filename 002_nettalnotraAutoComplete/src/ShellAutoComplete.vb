' Turns on shell autocomplete for a text box, or for a combo box's edit area, with one
' SHAutoComplete call. It takes either raw SHACF flag values or the matching enum. Combo boxes are
' resolved to their child edit window by GetComboBoxEditAreaHandle, which ManuallyAutoComplete
' also uses.
Imports System.Runtime.InteropServices
Imports System.EventArgs

Public Class ShellAutoComplete

    Public Declare Function SHAutoComplete Lib "SHLWAPI.DLL" (ByVal hwndEdit As IntPtr, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' The ANSI entry point is bound, so the class-name string is marshalled as ANSI text.
    ''' </summary>
    Public Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As IntPtr) As IntPtr

    Public Const SHACF_DEFAULT As Integer = &H0
    Public Const SHACF_FILESYSTEM As Integer = &H1
    ''' <summary>
    ''' 2 Or 4 = 6, which selects URL history and recently used URLs together.
    ''' </summary>
    Public Const SHACF_URLALL As Integer = &H2 Or &H4
    Public Const SHACF_URLHISTORY As Integer = &H2
    Public Const SHACF_URLMRU As Integer = &H4
    Public Const SHACF_USETAB As Integer = &H8
    Public Const SHACF_FILESYS_ONLY As Integer = &H10

    ''' <summary>
    ''' The high bits force autosuggest and autoappend on or off; for example, FileSystem Or
    ''' AutoSuggestForceON is &amp;H10000001.
    ''' </summary>
    Public Const SHACF_AUTOSUGGEST_FORCE_ON As Integer = &H10000000
    Public Const SHACF_AUTOSUGGEST_FORCE_OFF As Integer = &H20000000
    Public Const SHACF_AUTOAPPEND_FORCE_ON As Integer = &H40000000
    ''' <summary>
    ''' As an Integer, &amp;H80000000 is the sign bit, so this value is negative.
    ''' </summary>
    Public Const SHACF_AUTOAPPEND_FORCE_OFF As Integer = &H80000000

    <System.Flags()> _
    Public enum AutoCompleteOptions
        DefaultSetting   = SHACF_DEFAULT
        FileSystem       = SHACF_FILESYSTEM
        URLAll           = SHACF_URLALL
        URLHistory       = SHACF_URLHISTORY
        URLMostRecentlyUsed = SHACF_URLMRU
        UserTab          = SHACF_USETAB
        FileSystemOnly   = SHACF_FILESYS_ONLY

        AutoSuggestForceON  = SHACF_AUTOSUGGEST_FORCE_ON
        AutoSuggestForceOFF = SHACF_AUTOSUGGEST_FORCE_OFF
        AutoAppendForceON   = SHACF_AUTOAPPEND_FORCE_ON
        AutoAppendForceOFF  = SHACF_AUTOAPPEND_FORCE_OFF

    End Enum

    ''' <summary>
    ''' The HRESULT is stored in a local and is not passed back to the caller.
    ''' </summary>
    Public Shared Function Start(ByRef textbox As System.Windows.Forms.TextBox, ByVal dwFlags As Integer)
        Dim ret As Integer = SHAutoComplete(textbox.Handle, dwFlags)
    End Function

    ''' <summary>
    ''' The enum overload converts with CInt and passes the same bits as the Integer overload.
    ''' </summary>
    Public Shared Function Start(ByRef textbox As System.Windows.Forms.TextBox, ByVal dwFlags As ShellAutoComplete.AutoCompleteOptions)
        Dim ret As Integer = SHAutoComplete(textbox.Handle, CInt(dwFlags))
    End Function

    Public Shared Function Start(ByRef combobox As System.Windows.Forms.ComboBox, ByVal dwFlags As Integer)
        Dim ret As Integer = SHAutoComplete(GetComboBoxEditAreaHandle(combobox), dwFlags)
    End Function

    Public Shared Function Start(ByRef combobox As System.Windows.Forms.ComboBox, ByVal dwFlags As ShellAutoComplete.AutoCompleteOptions)
        Dim ret As Integer = SHAutoComplete(GetComboBoxEditAreaHandle(combobox), CInt(dwFlags))
    End Function

    Public Shared Function GetComboBoxEditAreaHandle(ByRef combobox As System.Windows.Forms.ComboBox) As IntPtr
        Dim comboboxHandle As IntPtr = combobox.Handle
        Dim hr As IntPtr = System.IntPtr.Zero
        Dim ret As IntPtr
        ' Searches the combo box's children, starting from the first, for a window whose class is
        ' EDIT; the last argument is zero, so the window title is not matched.
        ret = FindWindowEx(comboboxHandle, hr, "EDIT", System.IntPtr.Zero)
        If ret.Equals(System.IntPtr.Zero) Then
            Throw New Exception("ComboBox に編集可能領域が見つかりません")
        End If
        Return ret

    End Function

End Class
