''' <summary>
''' Implements IApplicationSection with the Visual Basic GetSetting and SaveSetting functions. These
''' keep values in the current user's registry area for VB program settings, keyed by product and
''' section. That storage has no company level, so Company raises an exception on both get and set.
''' </summary>
Public Class VBApplicationSection
  Implements IApplicationSection

  Protected strProduct As String
  Protected strSection As String

  Public Sub New(ByVal ProductName As String, Optional ByVal SectionName As String = "Option")
    strProduct = ProductName
    strSection = SectionName
  End Sub

  Public Property Product() As String Implements IApplicationSection.Product
    Get
      Return strProduct
    End Get
    Set(ByVal value As String)
      ' The new product name takes effect on the next read or write, since no key is held open.
      strProduct = value
    End Set
  End Property

  Public Property Section() As String Implements IApplicationSection.Section
    Get
      Return strSection
    End Get
    Set(ByVal value As String)
      strSection = value
    End Set
  End Property

  Public Property Company() As String Implements IApplicationSection.Company
    Get
      Throw New Exception("Company プロパティはサポートされていません")
    End Get
    Set(ByVal value As String)
      Throw New Exception("Company プロパティはサポートされていません")
    End Set
  End Property

  Public Function ReadKeyValue(ByVal key As String, ByVal defaultvalue As String) As String Implements IApplicationSection.ReadKeyValue
    ' GetSetting returns the given default when the key is absent.
    Return GetSetting(strProduct, strSection, key, defaultvalue)
  End Function


  Public Sub WriteKeyValue(ByVal key As String, ByVal value As String) Implements IApplicationSection.WriteKeyValue
    SaveSetting(strProduct, strSection, key, value)
  End Sub

End Class
