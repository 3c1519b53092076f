''' <summary>
''' A setting kept under a key name in an attached application section, with load, save and reset
''' operations and flags that track value changes.
''' </summary>
Public Interface IUserOption

    ReadOnly Property ApplicationSection() As IApplicationSection
    Sub setApplicationSection(ByRef appsec As IApplicationSection)

    Property KeyName() As String

    Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean
    Sub SaveSetting()
    Sub ResetSetting()

    Property WriteInValueChangedOnly() As Boolean
    Property ValueChanged() As Boolean
End Interface
