' Application section kept in the local-machine registry hive: the base class handles the keys,
' and this class only chooses the root key.
Imports Microsoft.Win32

Public Class LocalMachineApplicationSection
    Inherits RegistryApplicationSectionBase

    Public Sub New(ByVal company As String, ByVal product As String, Optional ByVal section As String = "Option")
        MyBase.New(company, product, section)
    End Sub

    ''' <summary>
    ''' Passes the HKEY_LOCAL_MACHINE root to openSectionKey, so writes there usually need
    ''' administrator rights on Windows.
    ''' </summary>
    Protected Overrides Sub refreshRegistryKey()
        Dim keyBase As RegistryKey = Registry.LocalMachine
        openSectionKey(keyBase)
    End Sub
End Class
