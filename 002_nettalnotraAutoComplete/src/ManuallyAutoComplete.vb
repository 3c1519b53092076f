' Connects the Windows shell autocomplete object to one edit window, fed by the shell's history,
' file-system and recent-item lists and an optional list of managed strings. The constructors
' capture the edit window handle, and the properties and SetListCustom record which sources are
' wanted. Apply then builds the source object and creates the autocomplete object, then
' initialises, configures and enables it in that order. setListSource picks a source directly when
' at most one is selected, and otherwise wraps all selected ones in a multi-source object. Each
' COM object is created from its class GUID by the Get functions.
Imports System.Runtime.InteropServices
Imports System.EventArgs


Public Class ManuallyAutoComplete

    ''' <summary>
    ''' Values are bit flags passed unchanged to IAutoComplete2.SetOptions, so they may be combined;
    ''' SuggestAppend is 1 Or 2 = 3.
    ''' </summary>
    <System.Flags()> _
    Public Enum AutoCompleteOptions
        None
        AutoSuggest = 1
        AutoAppend = 2
        Search = 4
        FilterPreFixes = 8
        UseTab = 16
        UpDownKeyDropsList = 32
        RtlReading = 64
        SuggestAppend = AutoSuggest Or AutoAppend
    End Enum

    ''' <summary>
    ''' Class IDs for creating shell COM objects with Type.GetTypeFromCLSID; this class reads only
    ''' GUID_AutoComplete, GUID_ACLHistory, GUID_ACListISF, GUID_ACLMRU and GUID_ACLMulti.
    ''' </summary>
    Public Shared GUID_IAutoCompList = New System.Guid("{00BB2760-6A77-11D0-A535-00C04FD7D062}")
    Public Shared GUID_IObjMgr = New System.Guid("{00BB2761-6A77-11D0-A535-00C04FD7D062}")
    Public Shared GUID_IACList = New System.Guid("{77A130B0-94FD-11D0-A544-00C04FD7D062}")
    Public Shared GUID_IACList2 = New System.Guid("{470141A0-5186-11D2-BBB6-0060977B464C}")
    Public Shared GUID_ICurrentWorkingDirectory = New System.Guid("{91956D21-9276-11D1-921A-006097DF5BD4}")
    Public Shared GUID_AutoComplete = New System.Guid("{00BB2763-6A77-11D0-A535-00C04FD7D062}")
    Public Shared GUID_ACLHistory = New System.Guid("{00BB2764-6A77-11D0-A535-00C04FD7D062}")
    Public Shared GUID_ACListISF = New System.Guid("{03C036F1-A186-11D0-824A-00AA005B4383}")
    Public Shared GUID_ACLMRU = New System.Guid("{6756A641-dE71-11D0-831B-00AA005B4383}")
    Public Shared GUID_ACLMulti = New System.Guid("{00BB2765-6A77-11D0-A535-00C04FD7D062}")
    Public Shared GUID_ACLCustomMRU = New System.Guid("{6935DB93-21E8-4CCC-BEB9-9fE3C77A297A}")


    Protected intptrEditHandle As IntPtr
    ''' <summary>
    ''' Defaults to 3, the same value as SuggestAppend.
    ''' </summary>
    Protected myAutoCompleteOptions As AutoCompleteOptions = AutoCompleteOptions.AutoSuggest Or AutoCompleteOptions.AutoAppend

    ''' <summary>
    ''' Holds either a single shell or custom source, or an IObjMgr object holding several; it stays
    ''' Nothing until a setListSource call finds a selected source.
    ''' </summary>
    Protected objListSource = Nothing
    Protected blnListURLHistory As Boolean = False
    Protected blnListFileSystem As Boolean = False
    Protected blnListMostRecentlyUsed As Boolean = False
    Protected blnListCustom As Boolean = False
    Protected colListCustom As ArrayList = Nothing

    Public Sub New(ByRef edithandle As IntPtr)
        intptrEditHandle = edithandle
    End Sub

    Public Sub New(ByRef textbox As System.Windows.Forms.TextBox)
        intptrEditHandle = textbox.Handle
    End Sub

    ''' <summary>
    ''' The combo box's own handle is not an edit window, so the handle of its child edit control is
    ''' looked up; this throws when the box has no editable area.
    ''' </summary>
    Public Sub New(ByRef combobox As System.Windows.Forms.ComboBox)
        intptrEditHandle = ShellAutoComplete.GetComboBoxEditAreaHandle(combobox)
    End Sub

    Public Property Options() As AutoCompleteOptions
        Get
            Return myAutoCompleteOptions
        End Get
        Set(ByVal Value As AutoCompleteOptions)
            myAutoCompleteOptions = Value
        End Set
    End Property

    Public Property ListURLHistory() As Boolean
        Get
            Return blnListURLHistory
        End Get
        Set(ByVal Value As Boolean)
            blnListURLHistory = Value
        End Set
    End Property

    Public Property ListFileSystem() As Boolean
        Get
            Return blnListFileSystem
        End Get
        Set(ByVal Value As Boolean)
            blnListFileSystem = Value
        End Set
    End Property

    Public Property ListMostRecentlyUsed() As Boolean
        Get
            Return blnListMostRecentlyUsed
        End Get
        Set(ByVal Value As Boolean)
            blnListMostRecentlyUsed = Value
        End Set
    End Property

    ''' <summary>
    ''' Passing Nothing turns the custom source off; the list is kept by reference and read only
    ''' when Apply runs.
    ''' </summary>
    Public Sub SetListCustom(ByRef list As ArrayList)
        colListCustom = list
        blnListCustom = Not (colListCustom Is Nothing)
    End Sub

    Public Sub Apply(ByVal enable As Boolean)
        ' Windows のシェルがない所（Mono 等）では COM のオートコンプリートを作れないので何もしない
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
        ' The source must exist before Init, which takes it as its second argument.
        Call setListSource
        If objListSource Is Nothing Then Exit Sub
        Dim myAutoComplete As IAutoComplete2 = GetAutoComplete()
        myAutoComplete.Init(intptrEditHandle, objListSource, "", "")
        myAutoComplete.SetOptions(myAutoCompleteOptions)
        Dim enableInt As Integer = 0
        If enable Then
            enableInt = 1
        End If
        ' The interface takes an Integer flag, so the Boolean is mapped to 1 or 0.
        myAutoComplete.Enable(enableInt)
        Marshal.ReleaseComObject(myAutoComplete)

    End Sub

    Protected Sub setListSource()
        ' convert custom list
        Dim customList As String()
        ' The list is read again on every Apply.
        blnListCustom = Not (colListCustom Is Nothing)
        If blnListCustom Then
            ' Sized to the full count. String items are packed from index 0, and the array is
            ' then cut to them.
            ReDim customList(colListCustom.Count - 1)
            Dim i As Integer = 0
            Dim item
            For Each item In colListCustom
                If TypeOf item Is String Then
                    customList(i) = CStr(item)
                    i = i + 1
                End If
            Next item
            ' Shrinks the array to the i strings that were packed. For {"a", 5, "b"}, the array
            ' starts with 3 slots, receives "a" and "b", and is cut to 2. With i = 0 the bound is
            ' -1, which gives an empty array.
            ReDim Preserve customList(i - 1)
            ' A list with no String items clears the custom flag for this Apply.
            If i = 0 Then
                blnListCustom = False
            End If
        End If

        ' Counts the selected sources to choose between a single source and a multi-source object;
        ' URL history plus a custom list gives 2 and takes the Else branch.
        Dim numberChecked As Integer = 0
        Call CountBoolean(numberChecked, blnListURLHistory)
        Call CountBoolean(numberChecked, blnListFileSystem)
        Call CountBoolean(numberChecked, blnListMostRecentlyUsed)
        Call CountBoolean(numberChecked, blnListCustom)

        If numberChecked <= 1 Then
            ' Exactly one of these holds when the count is 1; with a count of 0 none does, and
            ' objListSource keeps whatever value it already had.
            If blnListURLHistory Then
                objListSource = GetACLHistory()
            ElseIf blnListFileSystem Then
                objListSource = GetACListISF()
            ElseIf blnListMostRecentlyUsed Then
                objListSource = GetACLMRU()
            ElseIf blnListCustom Then
                Dim impl As New SourceCustomList
                impl.strStringList = customList
                objListSource = impl
            End If
        Else
            ' The multi-source object is cast to IObjMgr so that each selected source can be
            ' appended, in the order history, file system, recent items, custom.
            Dim objmgr As IObjMgr = CType(GetACLMulti(), IObjMgr)
            If blnListURLHistory Then
                objmgr.Append(GetACLHistory())
            End If
            If blnListFileSystem Then
                objmgr.Append(GetACListISF())
            End If
            If blnListMostRecentlyUsed Then
                objmgr.Append(GetACLMRU())
            End If
            If blnListCustom Then
                Dim impl As New SourceCustomList
                impl.strStringList = customList
                objmgr.Append(impl)
            End If
            objListSource = objmgr
        End If
    End Sub

    ''' <summary>
    ''' counter is ByRef, so each call adds one to the caller's variable when value is True.
    ''' </summary>
    Protected Sub CountBoolean(ByRef counter As Integer, ByVal value As Boolean)
        If value Then
            counter = counter + 1
        End If
    End Sub

    ''' <summary>
    ''' Creates the shell autocomplete object by class ID; Apply holds the result as IAutoComplete2.
    ''' </summary>
    Protected Function GetAutoComplete() As Object
        Dim objType As Type
        ' Get Type Object (or CoClass) From Guid
        objType = Type.GetTypeFromCLSID(GUID_AutoComplete)
        ' Initialize instance of Type
        Return Activator.CreateInstance(objType)
    End Function

    Protected Function GetACLHistory() As Object
        Dim objType As Type
        ' Get Type Object (or CoClass) From Guid
        objType = Type.GetTypeFromCLSID(GUID_ACLHistory)
        ' Initialize instance of Type
        Return Activator.CreateInstance(objType)
    End Function

    Protected Function GetACLMRU() As Object
        Dim objType As Type
        ' Get Type Object (or CoClass) From Guid
        objType = Type.GetTypeFromCLSID(GUID_ACLMRU)
        ' Initialize instance of Type
        Return Activator.CreateInstance(objType)
    End Function

    Protected Function GetACListISF() As Object
        Dim objType As Type
        ' Get Type Object (or CoClass) From Guid
        objType = Type.GetTypeFromCLSID(GUID_ACListISF)
        ' Initialize instance of Type
        Return Activator.CreateInstance(objType)
    End Function

    Protected Function GetACLMulti() As Object
        Dim objType As Type
        ' Get Type Object (or CoClass) From Guid
        objType = Type.GetTypeFromCLSID(GUID_ACLMulti)
        ' Initialize instance of Type
        Return Activator.CreateInstance(objType)
    End Function

End Class
