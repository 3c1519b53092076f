' Base for the typed options, holding the application section, key name, write mode and changed
' flag that every subclass uses. Subclasses follow one cycle. LoadSetting reads the value and
' clears the flag, while Value setters and ResetSetting set it. SaveSetting writes when the flag
' is set or when WriteInValueChangedOnly is False.
Imports System.Windows.Forms

Public MustInherit Class UserOptionBase
  Implements IUserOption

  Protected myAppSection As IApplicationSection
  Protected strKeyName As String
  Protected blnWriteInValueChangedOnly As Boolean = True
  ''' <summary>
  ''' Starts False. Subclass loads clear it on success and set it when they fall back to the
  ''' default.
  ''' </summary>
  Protected blnValueChanged As Boolean = False

  Public MustOverride Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean Implements IUserOption.LoadSetting
  Public MustOverride Sub SaveSetting() Implements IUserOption.SaveSetting
  Public MustOverride Sub ResetSetting() Implements IUserOption.ResetSetting

  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String)
    setApplicationSection(appsec)
    KeyName = key
  End Sub

  Public ReadOnly Property ApplicationSection() As IApplicationSection Implements IUserOption.ApplicationSection
    Get
      Return myAppSection
    End Get
  End Property


  ''' <summary>
  ''' ApplicationSecitonの変更
  ''' 
  ''' </summary>
  ''' <param name="appsec"></param>
  ''' <remarks></remarks>
  Public Sub setApplicationSection(ByRef appsec As IApplicationSection) Implements IUserOption.setApplicationSection

    ' Only swaps the store and does not reload the current value, so call LoadSetting afterwards
    ' to read from the new section.
    myAppSection = appsec

  End Sub

  Public Property KeyName() As String Implements IUserOption.KeyName
    Get
      Return strKeyName
    End Get
    Set(ByVal value As String)
      ' Renaming the key does not move or reload stored data.
      strKeyName = value
    End Set
  End Property

  'レジストリへ書き込み
  ''' <summary>
  ''' レジストリへ書き込み時のスイッチ
  ''' </summary>
  ''' <value>True:オプション値変更時のみ書き込み
  ''' False:常に書き込む</value>
  ''' <returns>書き込み設定</returns>
  ''' <remarks></remarks>
  Public Property WriteInValueChangedOnly() As Boolean Implements IUserOption.WriteInValueChangedOnly
    Get
      Return blnWriteInValueChangedOnly
    End Get
    Set(ByVal value As Boolean)
      blnWriteInValueChangedOnly = value
    End Set
  End Property

  ''' <summary>
  ''' プロパティ変更記録
  ''' WriteInValueChangedOnly=Trueの時の判断で使用
  ''' </summary>
  ''' <value>True:オプション値変更あり
  ''' False:オプション値未変更(初期値)</value>
  ''' <returns>書き込み設定</returns>
  ''' <remarks></remarks>
  Public Property ValueChanged() As Boolean Implements IUserOption.ValueChanged
    Get
      Return blnValueChanged
    End Get
    Set(ByVal value As Boolean)
      blnValueChanged = value
    End Set
  End Property


End Class
