Imports net.talnotra.UserOption

Public Class UserOptionTests

    ''' <summary>
    ''' A fresh GUID in "N" form (32 hex digits, no hyphens) gives each test its own store, so runs
    ''' never read one another's values.
    ''' </summary>
    Private Shared Function NewProduct() As String
        Return "nettalnotraTests" & Guid.NewGuid().ToString("N")
    End Function

    <Fact>
    Public Sub EachKindOfOptionIsSavedReloadedAndResetInVBSettings()
        Dim sec As New VBApplicationSection(NewProduct())
        Dim dt As New Date(2009, 4, 1, 12, 30, 15)
        Dim rect As New Rectangle(10, 20, 300, 200)

        Dim optBool As New BooleanOption(sec, "Bool", False)
        Dim optDate As New DateOption(sec, "Date", New Date(2000, 1, 1))
        Dim optInt As New IntegerOption(sec, "Int", 5)
        Dim optStr As New StringOption(sec, "Str", "default")
        Dim optEnc As New EncipheredStringOption(sec, "Enc", "key12345", "iv123456", "secret0")
        Dim optBounds As New WindowBoundsOption(sec, "Bounds", New Rectangle(0, 0, 100, 100))
        ' Values reach the store only through SaveSetting. The checks below build new option
        ' objects, so each value must come back from the store and not from these instances.
        optBool.Value = True : optBool.SaveSetting()
        optDate.Value = dt : optDate.SaveSetting()
        optInt.Value = 42 : optInt.SaveSetting()
        optStr.Value = "値" : optStr.SaveSetting()
        optEnc.Value = "秘密" : optEnc.SaveSetting()
        optBounds.Value = rect : optBounds.SaveSetting()

        Assert.True(New BooleanOption(sec, "Bool", False).Value)
        Assert.Equal(dt, New DateOption(sec, "Date", New Date(2000, 1, 1)).Value)
        Assert.Equal(42, New IntegerOption(sec, "Int", 5).Value)
        Assert.Equal("値", New StringOption(sec, "Str", "default").Value)
        Assert.Equal("秘密", New EncipheredStringOption(sec, "Enc", "key12345", "iv123456", "secret0").Value)
        Assert.Equal(rect, New WindowBoundsOption(sec, "Bounds", New Rectangle(0, 0, 100, 100)).Value)

        ' 暗号化された文字列だけが保存される
        Assert.NotEqual("秘密", sec.ReadKeyValue("Enc", ""))

        ' Each reset is followed by a save. Only then does a reload with the same default return 5
        ' and "default".
        optInt.ResetSetting() : optInt.SaveSetting()
        optStr.ResetSetting() : optStr.SaveSetting()
        Assert.Equal(5, New IntegerOption(sec, "Int", 5).Value)
        Assert.Equal("default", New StringOption(sec, "Str", "default").Value)
    End Sub

    <Fact>
    Public Sub OptionsAreKeptInTheCurrentUserRegistry()
        Dim strProduct As String = NewProduct()
        Dim optStr As New StringOption(New CurrentUserApplicationSection("talnotra", strProduct, "Test"), "Str")
        optStr.Value = "レジストリ"
        optStr.SaveSetting()
        ' The key is opened directly through the registry API to prove the value sits under
        ' HKEY_CURRENT_USER\Software\talnotra\<product>\Test. If the key is missing, OpenSubKey
        ' returns Nothing and GetValue throws, which fails the test.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\talnotra\" & strProduct & "\Test")
            Assert.Equal("レジストリ", key.GetValue("Str"))
        End Using
        Assert.Equal("レジストリ", New StringOption(New CurrentUserApplicationSection("talnotra", strProduct, "Test"), "Str").Value)
    End Sub

    <Fact>
    Public Sub AStoredValueOutsideTheLimitsFallsBackToTheDefaultAndIsRewritten()
        Dim sec As IApplicationSection = New VBApplicationSection(NewProduct())
        ' Bad data is written raw through the section to stand for a corrupted store. The value
        ' 500 is above the 0 to 100 limits used below.
        sec.WriteKeyValue("Int", "500")
        ' Only the width part of the bounds is unreadable. The check below expects the whole
        ' rectangle to fall back to its default.
        sec.WriteKeyValue("Bounds_WIDTH", "abc")
        ' The limits are 0 to 100 with a default of 7. Reading 500 returns 7, and constructing the
        ' option alone rewrites the stored text to "7".
        Assert.Equal(7, New IntegerOption(sec, "Int", 0, 100, 7).Value)
        Assert.Equal("7", sec.ReadKeyValue("Int", ""))
        Assert.Equal(New Rectangle(1, 2, 30, 40), New WindowBoundsOption(sec, "Bounds", New Rectangle(1, 2, 30, 40)).Value)

        ' 読めない日付と暗号文も既定値に戻り、書き直される
        sec.WriteKeyValue("Date_MONTH", "13")
        ' Month 13 cannot form a date, so the default of 1 January 2000 is used and its month is
        ' written back as "1".
        Assert.Equal(New Date(2000, 1, 1), New DateOption(sec, "Date", New Date(2000, 1, 1)).Value)
        Assert.Equal("1", sec.ReadKeyValue("Date_MONTH", ""))
        sec.WriteKeyValue("Enc", "読めない")
        ' Text that does not decipher gives the default "secret0". Its enciphered form then
        ' replaces the bad value.
        Assert.Equal("secret0", New EncipheredStringOption(sec, "Enc", "key12345", "iv123456", "secret0").Value)
        Assert.NotEqual("読めない", sec.ReadKeyValue("Enc", ""))
    End Sub

    <Fact>
    Public Sub TheMainFormsDefaultBoundsAreCentred()
        Dim opt As New net.talnotra.MyDocumentCreator.UserOption.WindowBoundsOption( _
            New net.talnotra.MyDocumentCreator.UserOption.VBApplicationSection(NewProduct(), "Window"), "MainForm", New Size(100, 80))
        Dim sizeScreen As Size = Screen.PrimaryScreen.Bounds.Size
        ' Integer division centres the window and rounds down. For example, on a 1920x1080 screen
        ' the expected bounds are (910, 500, 100, 80).
        Assert.Equal(New Rectangle((sizeScreen.Width - 100) \ 2, (sizeScreen.Height - 80) \ 2, 100, 80), opt.Value)
    End Sub

End Class
