' Implements IApplicationSection on the Windows registry, reading and writing string values in one
' open section key. Subclasses choose the root hive in refreshRegistryKey. The constructor and
' each Company, Product or Section setter call it, so the open key follows the current names.
' openSectionKey does the opening and closes the key it replaces.
Imports Microsoft.Win32

Public MustInherit Class RegistryApplicationSectionBase
  Implements IApplicationSection

  Protected strCompany As String
  Protected strProduct As String
  Protected strSection As String

  Protected myRegistryKey As RegistryKey

  Public Sub New(ByVal company As String, ByVal product As String, Optional ByVal section As String = "Option")
    strCompany = company
    strProduct = product
    strSection = section

    ' The overridable method runs from the base constructor, before any subclass constructor body,
    ' so overrides must not depend on subclass state.
    refreshRegistryKey()
  End Sub

  Public Property Company() As String Implements IApplicationSection.Company
    Get
      Return strCompany
    End Get
    Set(ByVal value As String)
      strCompany = value
      refreshRegistryKey()
    End Set
  End Property

  Public Property Product() As String Implements IApplicationSection.Product
    Get
      Return strProduct
    End Get
    Set(ByVal value As String)
      strProduct = value
      refreshRegistryKey()
    End Set
  End Property

  Public Function ReadKeyValue(ByVal key As String, ByVal defaultvalue As String) As String Implements IApplicationSection.ReadKeyValue
    ' A missing value yields the default, and the stored object is turned into text with ToString.
    Return myRegistryKey.GetValue(key, defaultvalue).ToString()
  End Function


  Public Property Section() As String Implements IApplicationSection.Section
    Get
      Return strSection
    End Get
    Set(ByVal value As String)
      strSection = value
      refreshRegistryKey()
    End Set
  End Property

  Public Sub WriteKeyValue(ByVal key As String, ByVal value As String) Implements IApplicationSection.WriteKeyValue
    myRegistryKey.SetValue(key, value)
  End Sub

  Protected MustOverride Sub refreshRegistryKey()

  ''' <summary>
  ''' keyBase\Software\company\product\section を開いて（なければ作って）myRegistryKey にする。
  ''' 前のセクションのキーと、途中の階層のキーは閉じる。
  ''' </summary>
  Protected Sub openSectionKey(ByVal keyBase As RegistryKey)
    If myRegistryKey IsNot Nothing Then myRegistryKey.Close()
    ' Each level is created if absent. The intermediate keys are disposed when the Using block
    ' ends, while the section key stays open in myRegistryKey.
    Using keySoftware As RegistryKey = keyBase.CreateSubKey("Software"), _
          keyCompany As RegistryKey = keySoftware.CreateSubKey(strCompany), _
          keyProduct As RegistryKey = keyCompany.CreateSubKey(strProduct)
      myRegistryKey = keyProduct.CreateSubKey(strSection)
    End Using
  End Sub
End Class

' マイコンピュータ以下のに保存する
Public Class CurrentUserApplicationSection
  Inherits RegistryApplicationSectionBase

  Public Sub New(ByVal company As String, ByVal product As String, Optional ByVal section As String = "Option")
    MyBase.New(company, product, section)
  End Sub


  Protected Overrides Sub refreshRegistryKey()
    Dim regKey As RegistryKey = Registry.CurrentUser
    openSectionKey(regKey)
  End Sub

End Class
