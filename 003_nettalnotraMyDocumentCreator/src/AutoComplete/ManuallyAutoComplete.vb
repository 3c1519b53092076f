' Attaches shell autocompletion to an edit window by creating the COM objects directly, without
' calling SHAutoComplete. ManuallyAutoComplete holds an edit handle, option flags and a set of
' list-source switches. Apply first calls setListSource, which builds one source object, or a
' multi-source object with each chosen source appended. Apply then creates the autocomplete
' object, passes it the handle and the source, sets the options and enables or disables it. A
' custom string list is served through SourceCustomList, a string enumerator with its own cursor,
' and every Apply rebuilds the source from the current switches and list contents.
Imports System.Runtime.InteropServices


Namespace AutoComplete

    ''' <summary>
    ''' Windows Vista における特定の条件の場合、ShellAutoComplete クラスの
    ''' SHAutoComplete メソッドを使用するとリストを生成せず落ちる場合が存在する。
    ''' このメソッドをコールせず、IObjMgr オブジェクトを使用する方法を実装する。
    ''' </summary>
    ''' <remarks>
    ''' 実行プラットフォームが、Vista の場合のみ使用を推奨する。
    ''' コンパイルした場合、XPIIと互換性はありません。
    ''' 参考にしたコードでは、リストを外部に求めると 例外が発生して
    ''' 落ちるとのことです。内部で完結する場合のみ検証できた旨の記載があり、
    ''' 参考コードと同様です。
    ''' </remarks>
    Public Class ManuallyAutoComplete

        ''' <summary>
        ''' Bit flags combined with Or and passed unchanged to SetOptions in Apply; the default held
        ''' in myAutoCompleteOptions is AutoSuggest Or AutoAppend, that is &amp;H3.
        ''' </summary>
        <Flags()> _
        Public Enum AutoCompleteOptions
            None = &H0
            AutoSuggest = &H1
            AutoAppend = &H2
            Search = &H4
            FilterPreFixes = &H8
            UseTab = &H10
            UpDownKeyDropsList = &H20
            RtlReading = &H40
        End Enum

        Public Shared GUID_IAutoCompList = New Guid("{00BB2760-6A77-11D0-A535-00C04FD7D062}")
        Public Shared GUID_IObjMgr = New Guid("{00BB2761-6A77-11D0-A535-00C04FD7D062}")
        Public Shared GUID_IACList = New Guid("{77A130B0-94FD-11D0-A544-00C04FD7D062}")
        Public Shared GUID_IACList2 = New Guid("{470141A0-5186-11D2-BBB6-0060977B464C}")
        Public Shared GUID_ICurrentWorkingDirectory = New Guid("{91956D21-9276-11D1-921A-006097DF5BD4}")

        ''' <summary>
        ''' These class IDs are turned into COM types by Type.GetTypeFromCLSID in the Get factory
        ''' functions at the end of the class.
        ''' </summary>
        Public Shared GUID_AutoComplete = New Guid("{00BB2763-6A77-11D0-A535-00C04FD7D062}")
        Public Shared GUID_ACLHistory = New Guid("{00BB2764-6A77-11D0-A535-00C04FD7D062}")
        Public Shared GUID_ACListISF = New Guid("{03C036F1-A186-11D0-824A-00AA005B4383}")
        Public Shared GUID_ACLMRU = New Guid("{6756A641-dE71-11D0-831B-00AA005B4383}")   ' MRU= Most Recently Used
        Public Shared GUID_ACLMulti = New Guid("{00BB2765-6A77-11D0-A535-00C04FD7D062}")
        Public Shared GUID_ACLCustomMRU = New Guid("{6935DB93-21E8-4CCC-BEB9-9fE3C77A297A}")

        ''' <summary>
        ''' Window handle given to Init in Apply; it is set only by a constructor and never changed
        ''' afterwards.
        ''' </summary>
        Protected intptrEditHandle As IntPtr
        Protected myAutoCompleteOptions As AutoCompleteOptions _
                                        = AutoCompleteOptions.AutoSuggest _
                                        Or AutoCompleteOptions.AutoAppend
        ''' <summary>
        ''' Built by setListSource and left in the field after Apply returns; while it is Nothing,
        ''' Apply stops before creating the autocomplete object.
        ''' </summary>
        Protected objListSource As Object = Nothing
        Protected blnListURLHistory As Boolean = False
        Protected blnListFileSystem As Boolean = False
        Protected blnListMostRecentlyUsed As Boolean = False
        ''' <summary>
        ''' setListSource recomputes this from colListCustom, so the value set by SetListCustom is
        ''' always overwritten at the next Apply.
        ''' </summary>
        Protected blnListCustom As Boolean = False
        Protected colListCustom As ArrayList = Nothing

        Public Sub New(ByRef edithandle As IntPtr)
            intptrEditHandle = edithandle
        End Sub     ' 編集可能コントロールの操作用ハンドル

        Public Sub New(ByRef textbox As TextBox)
            intptrEditHandle = textbox.Handle
        End Sub     ' Simple TextBox

        ''' <summary>
        ''' Uses the combo's child EDIT window; GetComboBoxEditAreaHandle throws if the combo box
        ''' has none.
        ''' </summary>
        Public Sub New(ByRef combobox As ComboBox)
            intptrEditHandle = ShellAutoComplete.GetComboBoxEditAreaHandle( _
                                                  combobox)
        End Sub     ' Combo Box


        Public Property Options() As AutoCompleteOptions
            Get
                Return myAutoCompleteOptions
            End Get
            Set(ByVal value As AutoCompleteOptions)
                myAutoCompleteOptions = value
            End Set
        End Property

        Public Property ListURLHistory() As Boolean
            Get
                Return blnListURLHistory
            End Get
            Set(ByVal value As Boolean)
                blnListURLHistory = value
            End Set
        End Property
        Public Property ListFileSystem() As Boolean
            Get
                Return blnListFileSystem
            End Get
            Set(ByVal value As Boolean)
                blnListFileSystem = value
            End Set
        End Property
        Public Property ListMostRecentlyUsed() As Boolean
            Get
                Return blnListMostRecentlyUsed
            End Get
            Set(ByVal value As Boolean)
                blnListMostRecentlyUsed = value
            End Set
        End Property
        ' ListCustom は個別に設定する。詳細は以下に従う
        Public Sub SetListCustom(ByRef list As ArrayList)
            colListCustom = list
            blnListCustom = If( _
                 colListCustom Is Nothing, _
                 False, _
                 True _
            )
        End Sub

        ' オートコンプリートを適用する
        Public Sub Apply(ByVal enable As Boolean)
            ' Windows のシェルがない所（Mono 等）では COM のオートコンプリートを作れないので何もしない
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub

            ' Must run before the autocomplete object is created, since Init needs the finished
            ' source object.
            setListSource()
            If objListSource Is Nothing Then Exit Sub

            ' The Object returned by GetAutoComplete is cast to IAutoComplete2 on assignment.
            Dim AutoComplete As IAutoComplete2
            AutoComplete = GetAutoComplete()
            ' The two empty strings are the registry key path and the quick-complete format that
            ' Init accepts; neither is used here.
            AutoComplete.Init( _
                intptrEditHandle, _
                objListSource, _
                "", _
                "")
            AutoComplete.SetOptions(myAutoCompleteOptions)
            ' Enable takes an integer: 1 turns autocompletion on and 0 turns it off.
            Dim autocompleteenable As Integer = 0
            If enable Then autocompleteenable = 1
            AutoComplete.Enable(autocompleteenable)
            ' Releases only this wrapper's reference; objListSource is not released and stays in
            ' the field.
            System.Runtime.InteropServices.Marshal.ReleaseComObject( _
                AutoComplete)

        End Sub     ' オートコンプリートを適用する

        ''' <summary>
        ''' Counts the selected sources. With one source, that object becomes the list directly.
        ''' With two or more, they are appended to a multi-source object. For example, history plus
        ''' a custom list gives count 2, so the history object is appended first and the custom
        ''' enumerator second.
        ''' </summary>
        Protected Sub setListSource()
            Dim count As Integer
            Dim strCustom() As String

            ' リストの中身は Apply のたびに読み直す
            blnListCustom = colListCustom IsNot Nothing
            If blnListCustom = True Then
                ' The array is sized to the whole ArrayList. Non-String entries are skipped and do
                ' not advance i, so 4 items with one Integer fill only slots 0 to 2, and the
                ' array is then cut to those slots.
                ReDim strCustom(colListCustom.Count - 1)

                Dim i As Integer = 0
                For Each strValue As Object In colListCustom
                    If TypeOf strValue Is String Then
                        strCustom(i) = strValue
                        i = i + 1
                    End If
                Next
                ' When no entry was a String, i is 0 and ReDim to -1 leaves an empty array; the
                ' custom source is then switched off just below.
                ReDim Preserve strCustom(i - 1)
                If i = 0 Then
                    ' 個々の実体が存在しない
                    blnListCustom = False
                End If
            End If

            count = 0
            CountBoolean(count, blnListURLHistory)
            CountBoolean(count, blnListFileSystem)
            CountBoolean(count, blnListMostRecentlyUsed)
            CountBoolean(count, blnListCustom)
            ' With count 0, no branch assigns, so objListSource keeps whatever an earlier Apply
            ' left, or Nothing on the first call.
            If count <= 1 Then
                If blnListURLHistory Then
                    objListSource = GetACLHistory()
                ElseIf blnListFileSystem Then
                    objListSource = GetACListISF()
                ElseIf blnListMostRecentlyUsed Then
                    objListSource = GetACLMRU()
                ElseIf blnListCustom Then
                    Dim custom As New SourceCustomList
                    custom.strStringList = strCustom
                    objListSource = custom
                End If

            Else
                ' The Object from GetACLMulti is cast to IObjMgr; sources are appended in the
                ' order of the If statements below.
                Dim objListMulti As IObjMgr
                objListMulti = GetACLMulti()
                If blnListURLHistory Then objListMulti.Append(GetACLHistory())
                If blnListFileSystem Then objListMulti.Append(GetACListISF())
                If blnListMostRecentlyUsed Then objListMulti.Append(GetACLMRU())
                If blnListCustom Then
                    Dim custom As New SourceCustomList
                    custom.strStringList = strCustom
                    objListMulti.Append(custom)
                End If
                objListSource = objListMulti
            End If

        End Sub

        ''' <summary>
        ''' ByRef lets each call increase the caller's counter.
        ''' </summary>
        Protected Sub CountBoolean(ByRef counter As Integer, ByVal value As Boolean)
            If value = True Then counter = counter + 1
        End Sub

        ''' <summary>
        ''' Each factory call creates a new COM instance, so every Apply works with fresh objects.
        ''' </summary>
        Protected Function GetAutoComplete() As Object
            Dim objReturn As Object
            Dim typeAutoComplete As Type
            typeAutoComplete = Type.GetTypeFromCLSID(GUID_AutoComplete)
            objReturn = Activator.CreateInstance(typeAutoComplete)
            Return objReturn
        End Function

        Protected Function GetACLHistory() As Object
            Dim objReturn As Object
            Dim typeACLHistory As Type
            typeACLHistory = Type.GetTypeFromCLSID(GUID_ACLHistory)
            objReturn = Activator.CreateInstance(typeACLHistory)
            Return objReturn
        End Function

        Protected Function GetACLMRU() As Object
            Dim objReturn As Object
            Dim typeACLMRU As Type
            typeACLMRU = Type.GetTypeFromCLSID(GUID_ACLMRU)
            objReturn = Activator.CreateInstance(typeACLMRU)
            Return objReturn
        End Function

        Protected Function GetACListISF() As Object
            Dim objReturn As Object
            Dim typeACListISF As Type
            typeACListISF = Type.GetTypeFromCLSID(GUID_ACListISF)
            objReturn = Activator.CreateInstance(typeACListISF)
            Return objReturn
        End Function

        Protected Function GetACLMulti() As Object
            Dim objReturn As Object
            Dim typeACLMulti As Type
            typeACLMulti = Type.GetTypeFromCLSID( _
                 GUID_ACLMulti)
            objReturn = _
                 Activator.CreateInstance( _
                      typeACLMulti)
            Return objReturn
        End Function


    End Class


    ''' <summary>
    ''' Made COM-visible with a fixed GUID so a managed string list can be handed to the shell as a
    ''' string enumerator.
    ''' </summary>
    <ComVisible(True)>  _
    <GuidAttribute("C5D051E1-B004-4163-A9FE-13526AE0537E")> _
    Public Class SourceCustomList
        Implements System.Runtime.InteropServices.UCOMIEnumString


        ' IAutoComplete#Init で設定する文字列集合を表すクラス

        Friend strStringList as String()
        ''' <summary>
        ''' Index of the next string to hand out; it starts at 0.
        ''' </summary>
        Protected intCurrentPosition as Integer

        ''' <summary>
        ''' The clone shares the same string array but copies the cursor, so the two enumerators
        ''' advance independently.
        ''' </summary>
        Public Sub Clone(ByRef ppenum as UCOMIEnumString) Implements System.Runtime.InteropServices.UCOMIEnumString.Clone

            Dim Alt as New SourceCustomList

            Alt.intCurrentPosition = Me.intCurrentPosition
            Alt.strStringList = Me.strStringList
            ppenum = Alt
            
        End Sub

        ''' <summary>
        ''' Copies strings from the cursor until celt items are delivered or the array ends. It
        ''' returns 0 only when all celt items were filled, otherwise 1. For example, with 3
        ''' strings, the cursor at 2 and celt 5, one string is fetched and the result is 1.
        ''' </summary>
        Public Function [Next](ByVal celt as Integer, ByVal rgelt() as String, ByRef pceltFetched as Integer) As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Next

            ' 戻り値が C/C++ の場合 0 を返す

            pceltFetched = 0
            Do While Me.intCurrentPosition <= Me.strStringList.Length-1 _
                 And pceltFetched < celt

                rgelt(pceltFetched) = Me.strStringList(Me.intCurrentPosition)
                intCurrentPosition += 1
                pceltFetched += 1

            Loop

            If pceltFetched = celt Then
                Return 0
            Else
                Return 1
            End If

        End Function

        Public Function Reset() as integer Implements System.Runtime.InteropServices.UCOMIEnumString.Reset

            intCurrentPosition = 0
            ' 戻り値が C/C++ の場合 0 を返す

            Return 0

        End Function

        ''' <summary>
        ''' Moves the cursor forward and returns 0 while it still points inside the array, otherwise
        ''' 1. With 3 strings and the cursor at 0, Skip(2) returns 0 and Skip(3) returns 1.
        ''' </summary>
        Public Function Skip(ByVal celt as Integer) as integer Implements System.Runtime.InteropServices.UCOMIEnumString.Skip

            intCurrentPosition = intCurrentPosition + celt

            ' 戻り値が C/C++ の場合 0 を返す

            If intCurrentPosition <= Me.strStringList.Length-1 Then

                Return 0

            Else
                
                Return 1

            End If

        End Function

        ''' <summary>
        ''' Replaces the array without resetting intCurrentPosition.
        ''' </summary>
        Public Sub SetList(ByVal list() as String)

            strStringList = list

        End Sub

    End Class


End Namespace
