' Stores a string setting in enciphered form under one key, while the inherited Value exposes the
' plain text. It reuses StringOption's fields and change tracking but replaces loading and saving,
' so the text passes through EncipheredText with the key and IV given at construction. The plain
' value can also be read back enciphered, or as a Base64 MD5 hash.
Imports System.Text
Imports System.Security.Cryptography
Imports net.talnotra.Data

Public NotInheritable Class EncipheredStringOption
  Inherits StringOption

  Private strKeyString As String
  Private strIVString As String

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, ByVal EncKey As String, ByVal EncIV As String, _
                 Optional ByVal defaultValue As String = "", _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    ' The Friend base constructor does not load. The key name, default and cipher strings are
    ' therefore all set here before LoadSetting, which needs them.
    MyBase.New(appsec)
    KeyName = key
    Me.DefaultValue = defaultValue
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    strKeyString = EncKey
    strIVString = EncIV
    LoadSetting()
  End Sub

  Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean
    Dim blnRes As Boolean = False

    Try
      With Me
        Dim strDef As String = ""

        If strDefault <> "" Then
          ' A non-empty default is enciphered so that, when the key is absent, the fallback goes
          ' through the same DecipherString step as stored text.
          strDef = EncipherString(strDefault)
        End If

        Dim strEnciphered As String = myAppSection.ReadKeyValue(strKeyName, strDef)
        Value = DecipherString(strEnciphered)
      End With
      blnValueChanged = False
    Catch ex As Exception
      strValue = strDefault
      ' Marked changed so that SaveSetting writes the default.
      blnValueChanged = True
      If ErrorOverwrite = True Then
        Me.SaveSetting()
        blnRes = True
      End If
    End Try

    Return blnRes
  End Function

 
  Public Overrides Sub SaveSetting()
    With myAppSection
      Try
        If blnWriteInValueChangedOnly = False OrElse blnValueChanged = True Then
          myAppSection.WriteKeyValue(strKeyName, EncipherString(strValue))
          blnValueChanged = False
        End If
      Catch ex As Exception
      End Try
    End With
  End Sub



  Private Function EncipherString(ByVal strText As String) As String
    ' Each call builds a new EncipheredText from the stored key and IV strings.
    Dim EText As EncipheredText = New EncipheredText(strKeyString, strIVString)
    Return EText.GetEnciphered(strText)
  End Function

  Private Function DecipherString(ByVal strText As String) As String
    Dim dText As EncipheredText = New EncipheredText(strKeyString, strIVString)
    Return dText.GetDeciphered(strText)
  End Function

  Private Function HashString(ByVal strText As String) As String
    Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
    ' The hash is taken over the UTF-8 bytes of the plain value and returned as Base64 text.
    Dim bs As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(strText))
    Dim result As String = Convert.ToBase64String(bs)
    Return result
  End Function

  Public ReadOnly Property EncipheredValue() As String
    Get
      Return EncipherString(strValue)
    End Get
  End Property

  Public ReadOnly Property HashValue() As String
    Get
      Return HashString(strValue)
    End Get
  End Property


End Class
