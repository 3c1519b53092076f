' Holds a String setting under one key, with a default and the change tracking from
' UserOptionBase. Reading needs no conversion, so the catch path in LoadSetting runs only when the
' application section itself throws. A Friend constructor lets a derived class build the object
' without loading, so it can set its own state first.
Imports System.Security.Cryptography
Imports net.talnotra.Data

Public Class StringOption
  Inherits UserOptionBase

  Protected strDefault As String
  Protected strValue As String

  ''' <summary>
  ''' Leaves the key empty and does not call LoadSetting. The caller must set KeyName and the
  ''' default, and then load.
  ''' </summary>
  Friend Sub New(ByRef appsec As IApplicationSection)
    MyBase.New(appsec, "")
  End Sub

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 Optional ByVal defaultValue As String = "", _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub


  Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

    Dim blnRes As Boolean = False

    Try
      With Me
        .Value = myAppSection.ReadKeyValue(strKeyName, strDefault)
      End With
      blnValueChanged = False
    Catch ex As Exception

      strValue = strDefault
      ' Marked changed so that SaveSetting writes the default.
      blnValueChanged = True

      If ErrorOverwrite = True Then
        ' The result is True when the default was handed to SaveSetting. SaveSetting swallows its
        ' own errors, so True does not confirm a write.
        Me.SaveSetting()
        blnRes = True
      End If
    End Try

    Return blnRes
  End Function

  Public Overrides Sub ResetSetting()
    strValue = strDefault
    blnValueChanged = True
  End Sub

  Public Overrides Sub SaveSetting()
    With myAppSection
      Try

        If blnWriteInValueChangedOnly = False OrElse blnValueChanged = True Then
          myAppSection.WriteKeyValue(strKeyName, strValue)
          blnValueChanged = False
        End If
      Catch ex As Exception
      End Try
    End With
  End Sub


  Public Property Value() As String
    Get
      Return strValue
    End Get
    Set(ByVal value As String)
      strValue = value
      blnValueChanged = True
    End Set
  End Property

  Public Property DefaultValue() As String
    Get
      Return strDefault
    End Get
    Set(ByVal Value As String)
      strDefault = Value
    End Set
  End Property


End Class
