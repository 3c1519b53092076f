''' <summary>
''' Holds a Date setting split across six keys, made by appending a suffix for year, month, day,
''' hour, minute and second to the key name. LoadSetting rebuilds the Date from those six integers
''' and takes the default's matching part for any key that is absent. SaveSetting writes the six
''' parts back. Milliseconds are not stored, so a reloaded value keeps whole seconds only.
''' </summary>
Public Class DateOption
  Inherits UserOptionBase

  Public Const KEYPLUS_YEAR As String = "_YEAR"
  Public Const KEYPLUS_MONTH As String = "_MONTH"
  Public Const KEYPLUS_DAY As String = "_DAY"
  Public Const KEYPLUS_HOUR As String = "_HOUR"
  Public Const KEYPLUS_MINUTE As String = "_MINUTE"
  Public Const KEYPLUS_SECOND As String = "_SECOND"


  Protected dateDefault As Date
  Protected dateValue As Date

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                  Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    ' Without an explicit default, the default is the time of construction, so a first load with
    ' no stored keys yields that moment.
    Me.DefaultValue = Now
    LoadSetting()
  End Sub

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 ByVal defaultValue As Date, Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean
    Dim blnRes As Boolean = False

    Try

      With Me
        ' Absent keys take the default's component, so a partial set mixes stored and default
        ' parts. A combination the Date constructor rejects, such as month 2 with day 31, throws
        ' and falls back to the default.
        .Value = New Date( _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_YEAR, dateDefault.Year.ToString())), _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_MONTH, dateDefault.Month.ToString())), _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_DAY, dateDefault.Day.ToString())), _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_HOUR, dateDefault.Hour.ToString())), _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_MINUTE, dateDefault.Minute.ToString())), _
              CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_SECOND, dateDefault.Second.ToString())) _
        )
      End With
      blnValueChanged = False
    Catch ex As Exception
      dateValue = dateDefault
      blnValueChanged = True

      If ErrorOverwrite = True Then
        Me.SaveSetting()
        blnRes = True
      End If
    End Try
    Return blnRes
  End Function

  Public Overrides Sub ResetSetting()
    dateValue = dateDefault
    blnValueChanged = True
  End Sub

  Public Overrides Sub SaveSetting()
    With myAppSection
      Try
        If blnWriteInValueChangedOnly = False OrElse blnValueChanged = True Then

          ' The integer parts are passed where WriteKeyValue expects a String and are converted
          ' implicitly.
          .WriteKeyValue(strKeyName & KEYPLUS_YEAR, dateValue.Year)
          .WriteKeyValue(strKeyName & KEYPLUS_MONTH, dateValue.Month)
          .WriteKeyValue(strKeyName & KEYPLUS_DAY, dateValue.Day)
          .WriteKeyValue(strKeyName & KEYPLUS_HOUR, dateValue.Hour)
          .WriteKeyValue(strKeyName & KEYPLUS_MINUTE, dateValue.Minute)
          .WriteKeyValue(strKeyName & KEYPLUS_SECOND, dateValue.Second)
        End If
        ' This sits outside the If, so the changed flag is cleared even when the write was
        ' skipped.
        blnValueChanged = False
      Catch ex As Exception
      End Try
    End With
  End Sub

  Public Property DefaultValue() As Date
    Get
      Return dateDefault
    End Get
    Set(ByVal value As Date)
      dateDefault = value
    End Set
  End Property

  Public Property Value() As Date
    Get
      Return dateValue
    End Get
    Set(ByVal value As Date)
      dateValue = value
      blnValueChanged = True
    End Set
  End Property



End Class
