Imports Microsoft.Win32

Public Class LocalMachineApplicationSection
    Inherits RegistryApplicationSectionBase

    ''' <summary>
    ''' Without a section argument, values go under Software\company\product\Option.
    ''' </summary>
    Public Sub New(ByVal company As String, ByVal product As String, Optional ByVal section As String = "Option")
        MyBase.New(company, product, section)
    End Sub

    ''' <summary>
    ''' CreateSubKey opens each existing level or creates it; under LocalMachine this needs
    ''' write rights, otherwise it throws.
    ''' </summary>
    Protected Overrides Sub refreshRegistryKey()
        Dim keyBase As RegistryKey = Registry.LocalMachine
        ' 前のセクションのキーと、途中の階層のキーは閉じる
        If myRegistryKey IsNot Nothing Then myRegistryKey.Close()
        Using keySoftware As RegistryKey = keyBase.CreateSubKey("Software"), _
              keyCompany As RegistryKey = keySoftware.CreateSubKey(strCompany), _
              keyProduct As RegistryKey = keyCompany.CreateSubKey(strProduct)
            myRegistryKey = keyProduct.CreateSubKey(strSection)
        End Using
    End Sub
End Class
