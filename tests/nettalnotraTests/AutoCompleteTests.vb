Imports System.Runtime.InteropServices
Imports net.talnotra.AutoComplete

Public Class AutoCompleteTests

    <Fact>
    Public Sub SourceCustomListEnumeratesItsStrings()
        Dim src As New SourceCustomList()
        src.SetList(New String() {"Red", "Green", "Blue"})
        ' rgelt has two slots (VB bound 1), so each Next call can return at most two strings.
        Dim rgelt(1) As String
        Dim fetched As Integer
        ' Red and Green fill both requested slots from the three-item list, so Next returns 0.
        Assert.Equal(0, src.Next(2, rgelt, fetched))
        Assert.Equal(New String() {"Red", "Green"}, rgelt)
        ' 残りが足りなければ S_FALSE (1)
        Assert.Equal(1, src.Next(2, rgelt, fetched))
        ' Only Blue was left, so fetched reports 1 and only the first slot is checked.
        Assert.Equal(1, fetched)
        Assert.Equal("Blue", rgelt(0))

        ' After Reset, Skip(2) passes Red and Green and returns 0. The clone must start at that
        ' same position, so its first Next yields Blue.
        src.Reset()
        Assert.Equal(0, src.Skip(2))
        Dim clone As UCOMIEnumString = Nothing
        src.Clone(clone)
        Assert.Equal(0, clone.Next(1, rgelt, fetched))
        Assert.Equal("Blue", rgelt(0))
    End Sub

    <Fact>
    Public Sub ManuallyAutoCompleteIsSkippedWithoutTheWindowsShell()
        ' This test has no assertions. It only requires that setting options, giving the list and
        ' both Apply calls finish without throwing.
        Using txt As New TextBox()
            Dim auto As New ManuallyAutoComplete(txt)
            auto.Options = ManuallyAutoComplete.AutoCompleteOptions.SuggestAppend
            auto.SetListCustom(New ArrayList(New String() {"Red", "Blue"}))
            auto.Apply(True)
            auto.Apply(False)
        End Using
    End Sub

    ''' <summary>
    ''' Apply が Windows で渡す候補の元（setListSource の結果）を取り出すためのサブクラス。
    ''' </summary>
    Private Class TestAutoComplete
        Inherits net.talnotra.MyDocumentCreator.AutoComplete.ManuallyAutoComplete

        Public Sub New()
            ' IntPtr.Zero is passed in place of a handle. The subclass only uses the list-source
            ' step.
            MyBase.New(IntPtr.Zero)
        End Sub

        Public Function CustomStrings() As String()
            ' Rebuilds objListSource from the current list before reading it. The result is
            ' Nothing when the source is not a SourceCustomList.
            setListSource()
            Dim custom = TryCast(objListSource, net.talnotra.MyDocumentCreator.AutoComplete.SourceCustomList)
            Return If(custom Is Nothing, Nothing, custom.strStringList)
        End Function
    End Class

    <Fact>
    Public Sub TheCustomListOffersOnlyItsCurrentStrings()
        Dim auto As New TestAutoComplete()
        Dim list As New ArrayList()
        auto.SetListCustom(list)
        ' With an empty list the test expects Nothing, not an empty array.
        Assert.Null(auto.CustomStrings())
        ' 空のリストに後から足した文字列も、文字列でない項目を除いて渡る
        list.AddRange(New Object() {"Red", 1, "Blue"})
        ' The list was handed over before it was filled, so this checks that its later contents
        ' are read again. The Integer 1 is dropped.
        Assert.Equal(New String() {"Red", "Blue"}, auto.CustomStrings())
    End Sub

End Class
