''' <summary>
''' Holds one Boolean setting stored under a single key of an IApplicationSection, with a current
''' value and a default. The constructor sets the write mode and the default before LoadSetting,
''' because the load uses the default as its fallback and may write it back. Assigning Value marks
''' the option changed. SaveSetting writes only changed values unless WriteInValueChangedOnly is
''' False.
''' </summary>
Public Class BooleanOption
  Inherits UserOptionBase

  Protected blnDefault As Boolean
  Protected blnValue As Boolean

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 Optional ByVal defaultValue As Boolean = False, _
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
        ' The stored text comes from Boolean.ToString, so "True" or "False" converts back. Any
        ' other text makes CBool throw, and the default is used instead.
        .Value = CBool(myAppSection.ReadKeyValue(strKeyName, blnDefault.ToString()))
      End With
      blnValueChanged = False
    Catch ex As Exception

      blnValue = blnDefault
      blnValueChanged = True

      If ErrorOverwrite = True Then
        Me.SaveSetting()
        blnRes = True
      End If
    End Try
    Return blnRes
  End Function

  Public Overrides Sub ResetSetting()
    blnValue = blnDefault
    blnValueChanged = True
  End Sub

  Public Overrides Sub SaveSetting()
    With myAppSection
      Try

        If blnWriteInValueChangedOnly = False OrElse blnValueChanged = True Then

          myAppSection.WriteKeyValue(strKeyName, blnValue.ToString())
          blnValueChanged = False
        End If
      Catch ex As Exception
      End Try
    End With
  End Sub

  Public Property Value() As Boolean
    Get
      Return blnValue
    End Get
    Set(ByVal value As Boolean)
      blnValue = value
      blnValueChanged = True
    End Set
  End Property


  Public Property DefaultValue() As Boolean
    Get
      Return blnDefault
    End Get
    Set(ByVal value As Boolean)
      blnDefault = value
    End Set
  End Property


End Class
