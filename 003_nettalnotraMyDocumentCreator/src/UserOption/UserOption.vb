' Keeps typed user settings (Boolean, Date, Integer, String and an enciphered String) in memory
' and moves them to and from an IApplicationSection store by key name. Each option's constructor
' stores the section and key, sets the write policy and default, then calls LoadSetting.
' LoadSetting reads the stored text with the default as fallback and converts it; on any failure
' it falls back to the default and, when ErrorOverwrite is set, calls SaveSetting. Assigning Value
' marks the option changed. SaveSetting writes when WriteInValueChangedOnly is off or the changed
' flag is set, and it catches and discards every exception raised inside it.
Imports System.Security.Permissions


Namespace UserOption

''' <summary>
''' ユーザーオプション情報の基本となる項目を提供します。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.InheritanceDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public MustInherit Class UserOptionBase : Implements IUserOption

	''' <summary>
	''' 設定情報が属する場所を表す IApplicationSection オブジェクトを保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected myAppSection As IApplicationSection

	''' <summary>
	''' 適用される設定を識別するキー名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Protected strKeyName As String

	''' <summary>
	''' 項目値に変更があった場合のみレジストリを更新する処理を行うかどうか指定する値です。
	''' </summary>
	''' <remarks>標準は有効になっています。無効にするには False を指定します。</remarks>
	Protected blnWriteInValueChangedOnly As Boolean = True

	''' <summary>
	''' 値を保持する項目の値が更新されたかどうかを表す値です。
	''' </summary>
	''' <remarks>標準は無効ですが、値が設定された後は有効になります。</remarks>
	Protected blnValueChanged As Boolean = False

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <param name="ErrorOverwrite">読込処理で失敗した時、成功するまで設定変更処理(SaveSetting)を行うかどうかを表します。標準では True が設定されています。</param>
	''' <returns>成功するまで設定変更を行ったか、失敗したまま読込を終了したか返します。</returns>
	''' <remarks></remarks>
	Public MustOverride Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean _
		Implements IUserOption.LoadSetting

	''' <summary>
	''' 設定情報の書込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public MustOverride Sub SaveSetting() _
		Implements IUserOption.SaveSetting

	''' <summary>
	''' 保持する設定情報の初期化を行います。
	''' </summary>
	''' <remarks></remarks>
	Public MustOverride Sub ResetSetting() _
		Implements IUserOption.ResetSetting

	''' <summary>
	''' コンテナ(appsec)・キー名(key)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String)

		' Only the section and key are stored here and nothing is read. Each subclass constructor
		' sets its policy and default after this call and before LoadSetting, since LoadSetting
		' falls back to that default.
		Me.setApplicationSection(appsec)
		Me.KeyName = key

	End Sub

	Public ReadOnly Property ApplicationSection() As IApplicationSection _
		Implements IUserOption.ApplicationSection
		Get
			Return myAppSection
		End Get
	End Property

	Public Sub setApplicationSection(ByRef appsec As IApplicationSection) Implements IUserOption.setApplicationSection

		' Later LoadSetting and SaveSetting calls use the new section, but the value already held
		' is neither reloaded nor written by this call.
		Me.myAppSection = appsec

	End Sub

	Public Property KeyName() As String _
		Implements IUserOption.KeyName
		Get
			Return strKeyName
		End Get
		Set(ByVal Value As String)
			strKeyName = Value
		End Set
	End Property

	Public Property WriteInValueChangedOnly() As Boolean _
		Implements IUserOption.WriteInValueChangedOnly
		Get
			Return blnWriteInValueChangedOnly
		End Get
		Set(ByVal Value As Boolean)
			blnWriteInValueChangedOnly = Value
		End Set
	End Property

	Public Property ValueChanged() As Boolean _
		Implements IUserOption.ValueChanged
		Get
			Return blnValueChanged
		End Get
		Set(ByVal Value As Boolean)
			blnValueChanged = Value
		End Set
	End Property

End Class

''' <summary>
''' ブール(真偽)値で情報を保持するための機能を提供します。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class BooleanOption : Inherits UserOptionBase

	''' <summary>
	''' 既定のブール(真偽)値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected blnDefault As Boolean

	''' <summary>
	''' 保持しているブール(真偽)値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected blnValue As Boolean

	''' <summary>
	''' コンテナ(appsec)・レジストリのキー名(key)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。既定のブール(真偽)値は、False に設定されています。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   Optional ByVal defaultValue As Boolean = False, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		' The policy and default are set before LoadSetting: LoadSetting passes the default as
		' fallback text and restores it on failure, and SaveSetting consults the policy during
		' repair.
		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

		Dim RepairSetting As Boolean = False

		Try
			' CType accepts "True" or "False" in any letter case, and numeric text where zero
			' gives False and any other number gives True. Text such as "yes" throws
			' InvalidCastException and ends in the catch.
			Me.Value = CType( _
				Me.myAppSection.ReadKeyValue( _
					Me.strKeyName, _
					blnDefault.ToString _
				), _
				Boolean _
			)

			' Cleared after the Value setter has just marked the option changed, so a successful
			' load counts as unchanged and a following SaveSetting skips the write while
			' WriteInValueChangedOnly is on.
			Me.blnValueChanged = False
		Catch ex As System.Exception
			Me.blnValue = Me.blnDefault
			' Marking the fallback as changed lets the SaveSetting below write it even under the
			' change-only policy, replacing the unreadable stored text.
			Me.blnValueChanged = True

			If ErrorOverwrite Then
				Me.SaveSetting()
				RepairSetting = True
			End If
		End Try

		' True means a write-back was attempted, not that it succeeded, because SaveSetting
		' discards its own exceptions.
		Return RepairSetting

	End Function

	Public Overrides Sub ResetSetting()

		Me.blnValue = Me.blnDefault
		' Only the in-memory value is reset; the store keeps its old text until SaveSetting runs,
		' which the changed flag now lets through.
		Me.blnValueChanged = True

	End Sub

	Public Overrides Sub SaveSetting()

		With Me.myAppSection
			Try
				' Writes unless the change-only policy is on and nothing has changed. For example,
				' with the policy on and the flag False the write is skipped; with the policy off
				' every call writes.
				If (Me.blnWriteInValueChangedOnly AndAlso _
					Me.blnValueChanged) Or _
				   (Not Me.blnWriteInValueChangedOnly) Then

					' Boolean.ToString yields "True" or "False", which the CType in LoadSetting
					' reads back.
					Me.myAppSection.WriteKeyValue(Me.strKeyName, Me.blnValue.ToString)

					' Cleared only after a successful write, so a write that throws leaves the
					' option marked changed for the next attempt.
					Me.blnValueChanged = False
				End If
			Catch ex As System.Exception

			End Try
		End With

	End Sub


	Public Property Value() As Boolean
		Get
			Return Me.blnValue
		End Get
		Set(ByVal Value As Boolean)
			Me.blnValue = Value
			Me.blnValueChanged = True
		End Set
	End Property

	Public Property DefaultValue() As Boolean
		Get
			Return Me.blnDefault
		End Get
		Set(ByVal Value As Boolean)
			' The default is neither validated nor written to the store; it matters only as
			' LoadSetting's fallback and ResetSetting's target.
			Me.blnDefault = Value
		End Set
	End Property

End Class

''' <summary>
''' 日付を保持するための機能を提供します。
''' </summary>
''' <remarks>日付はアプリケーションレジストリに保持されるため、日付の読込、書込処理には日付分割接尾辞を介します。</remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class DateOption : Inherits UserOptionBase

	''' <summary>
	''' 日付の数値と書式名を連結する、年の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_YEAR As String = "_YEAR"

	''' <summary>
	''' 日付の数値と書式名を連結する、月の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_MONTH As String = "_MONTH"

	''' <summary>
	''' 日付の数値と書式名を連結する、日の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_DAY As String = "_DAY"

	''' <summary>
	''' 日付の数値と書式名を連結する、時の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_HOUR As String = "_HOUR"

	''' <summary>
	''' 日付の数値と書式名を連結する、分の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_MINUTE As String = "_MINUTE"

	''' <summary>
	''' 日付の数値と書式名を連結する、秒の数値名を表す文字列です。
	''' </summary>
	''' <remarks></remarks>
	Public Const KEYPLUS_SECOND As String = "_SECOND"


	''' <summary>
	''' 既定の日付を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected dateDefault As Date

	''' <summary>
	''' 保持している日付を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected dateValue As Date

	''' <summary>
	''' コンテナ(appsec)・レジストリのキー名(key)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。既定の日付は、システムの現在日・時間に設定されています。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		' Now is captured once at construction. With no stored parts, each read falls back to the
		' matching part of that moment, the load succeeds, and nothing is marked changed or
		' written.
		Me.DefaultValue = Now
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' コンテナ(appsec)・レジストリのキー名(key)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。既定の日付は、defaultValue に設定されています。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="defaultValue">日付の既定値を表します。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   ByVal defaultValue As Date, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

		Dim RepairSetting As Boolean = False

		Try
			' Each part has its own suffixed key: key "Start" reads "Start_YEAR" through
			' "Start_SECOND". A missing part falls back on its own to the matching part of the
			' default, so a partly stored date mixes stored and default parts. Non-numeric text
			' fails in CInt, and the Date constructor rejects combinations such as month 13 or day
			' 31 of a 30-day month; both end in the catch. Milliseconds are not kept.
			Me.Value = New Date( _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_YEAR, dateDefault.Year.ToString)), _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_MONTH, dateDefault.Month.ToString)), _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_DAY, dateDefault.Day.ToString)), _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_HOUR, dateDefault.Hour.ToString)), _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_MINUTE, dateDefault.Minute.ToString)), _
								 CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_SECOND, dateDefault.Second.ToString)) _
							   )

			Me.blnValueChanged = False
		Catch ex As System.Exception
			' The field is set directly and then marked changed, so the repair save below writes
			' all six parts even under the change-only policy.
			Me.dateValue = Me.dateDefault
			Me.blnValueChanged = True

			If ErrorOverwrite Then
				Me.SaveSetting()
				RepairSetting = True
			End If
		End Try

		Return RepairSetting

	End Function

	Public Overrides Sub ResetSetting()

		Me.dateValue = Me.dateDefault
		Me.blnValueChanged = True

	End Sub

	Public Overrides Sub SaveSetting()

		With Me.myAppSection
			Try
				If (Me.blnWriteInValueChangedOnly AndAlso _
					Me.blnValueChanged) Or _
				   (Not Me.blnWriteInValueChangedOnly) Then

					' The six writes are separate. An exception partway leaves the earlier parts
					' written and the later ones untouched, and the catch discards it.
					.WriteKeyValue(Me.strKeyName & KEYPLUS_YEAR, CStr(Me.dateValue.Year))
					.WriteKeyValue(Me.strKeyName & KEYPLUS_MONTH, CStr(Me.dateValue.Month))
					.WriteKeyValue(Me.strKeyName & KEYPLUS_DAY, CStr(Me.dateValue.Day))
					.WriteKeyValue(Me.strKeyName & KEYPLUS_HOUR, CStr(Me.dateValue.Hour))
					.WriteKeyValue(Me.strKeyName & KEYPLUS_MINUTE, CStr(Me.dateValue.Minute))
					.WriteKeyValue(Me.strKeyName & KEYPLUS_SECOND, CStr(Me.dateValue.Second))

				End If

				' Cleared after the block, including when the policy skipped the write; an
				' exception in any of the writes jumps past this line and leaves the flag set.
				Me.blnValueChanged = False
			Catch ex As System.Exception

			End Try
		End With

	End Sub


	''' <summary>
	''' 既定の日付の取得または設定を行います。
	''' </summary>
	''' <value>既定の日付を表す Date オブジェクトです。</value>
	''' <returns>既定の日付を表す Date オブジェクトです。</returns>
	''' <remarks></remarks>
	Public Property DefaultValue() As Date
		Get
			Return Me.dateDefault
		End Get
		Set(ByVal Value As Date)
			Me.dateDefault = Value
		End Set
	End Property

	''' <summary>
	''' 保持している日付の取得または設定を行います。
	''' </summary>
	''' <value>保持している日付を表す Date オブジェクトです。</value>
	''' <returns>保持している日付を表す Date オブジェクトです。</returns>
	''' <remarks></remarks>
	Public Property Value() As Date
		Get
			Return Me.dateValue
		End Get
		Set(ByVal Value As Date)
			Me.dateValue = Value
			' Any assignment marks the option changed, even one that repeats the current date.
			Me.blnValueChanged = True
		End Set
	End Property

End Class

''' <summary>
''' 32ビット符号付き整数値を保持する機能を提供します。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class IntegerOption : Inherits UserOptionBase

	''' <summary>
	''' 既定の整数値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected intDefault As Integer

	''' <summary>
	''' 保持している整数値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected intValue As Integer

	''' <summary>
	''' 保持できる整数値の最小値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected intMini As Integer

	''' <summary>
	''' 保持できる整数値の最小値による比較を行うかどうかを表す値です。
	''' </summary>
	''' <remarks>初期設定では比較を行いません。</remarks>
	Protected blnCheckMini As Boolean = False

	''' <summary>
	''' 保持できる整数値の最大値を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected intMax As Integer

	''' <summary>
	''' 保持できる整数値の最大値による比較を行うかどうかを表す値です。
	''' </summary>
	''' <remarks>初期設定では比較を行いません。</remarks>
	Protected blnCheckMax As Boolean = False

	''' <summary>
	''' コンストラクタで与える制限値が最小値か最大値かを表します。
	''' </summary>
	''' <remarks></remarks>
	Public Enum LIMITWAY As Integer
		MINI = 0
		MAX = 1
	End Enum

	''' <summary>
	''' コンテナ(appsec)・キー名(key)・既定値(defaultValue)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。保持できる整数値の最小値を指定しない場合、比較はされません。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="defaultValue">既定値を表す整数です。この引数を省略した場合、0に設定されます。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   Optional ByVal defaultValue As Integer = 0, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		' Without limits, every Integer is accepted for both the default and the value.
		MyBase.New(appsec, key)

		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' コンテナ(appsec)・キー名(key)・最小値または最大値(MiniOrMax)・最小値または最大値(limit)・既定値(defaultValue)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="MiniOrMax">最小値または最大値を表す整数です。limit 引数で指定される値に基づき、最大値または最小値として設定されます。</param>
	''' <param name="limit">MiniOrMax 引数で指定される値に基づき、最大値または最小値として設定されます。</param>
	''' <param name="defaultValue">既定値を表す整数です。この引数を省略した場合、0に設定されます。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   ByVal MiniOrMax As Integer, _
				   ByVal limit As LIMITWAY, _
				   Optional ByVal defaultValue As Integer = 0, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		' Only the chosen bound is set and enabled, and the other stays unchecked. For example,
		' passing 5 with MAX allows any value up to 5. An enum value other than MINI or MAX sets
		' neither bound.
		Select Case limit
			Case LIMITWAY.MINI
				Me.MiniValue = MiniOrMax
			Case LIMITWAY.MAX
				Me.MaxValue = MiniOrMax
		End Select

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' コンテナ(appsec)・キー名(key)・最小値(mini)・最大値(max)・既定値(defaultValue)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。指定された最大値、最小値によって、既定値や値の範囲が制限されます。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="mini">保持を許す値の最小値を表します。</param>
	''' <param name="max">保持を許す値の最大値を表します。</param>
	''' <param name="defaultValue">既定値を表す整数です。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   ByVal mini As Integer, _
				   ByVal max As Integer, _
				   Optional ByVal defaultValue As Integer = 0, _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		' The limits are set before the default because the DefaultValue setter checks against
		' them. With mini 1 and max 10, leaving the optional default at 0 makes the constructor
		' throw ApplicationException.
		Me.MiniValue = mini
		Me.MaxValue = max

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

		Dim RepairSetting As Boolean = False

		Try
			' The Value setter applies the limits, so text that does not convert and numbers
			' outside them both throw into the catch. With limits 1 to 10, a stored "25" is
			' replaced by the default and, when ErrorOverwrite is set, rewritten.
			Me.Value = CType( _
				Me.myAppSection.ReadKeyValue( _
					Me.strKeyName, _
					intDefault.ToString _
				), _
				Integer _
			)

			Me.blnValueChanged = False
		Catch ex As System.Exception
			' The field is assigned directly, skipping the setter's range check; the default
			' passed that check when it was assigned.
			Me.intValue = Me.intDefault
			Me.blnValueChanged = True

			If ErrorOverwrite Then
				Me.SaveSetting()
				RepairSetting = True
			End If
		End Try

		Return RepairSetting

	End Function

	Public Overrides Sub SaveSetting()

		Try
			If (Me.blnWriteInValueChangedOnly AndAlso _
				Me.blnValueChanged) Or _
			   (Not Me.blnWriteInValueChangedOnly) Then

				' The value is written as decimal text so that the conversion in LoadSetting can
				' read it back.
				Me.myAppSection.WriteKeyValue(Me.strKeyName, Me.intValue.ToString)
				Me.blnValueChanged = False
			End If
		Catch ex As System.Exception

		End Try

	End Sub

	Public Overrides Sub ResetSetting()

		Me.intValue = Me.intDefault
		Me.blnValueChanged = True

	End Sub

	''' <summary>
	''' 既定の整数値の取得または設定を行います。
	''' </summary>
	''' <value>既定の整数値を表す整数です。</value>
	''' <returns>既定の整数値を表す整数です。</returns>
	''' <remarks></remarks>
	Public Property DefaultValue() As Integer
		Get
			Return Me.intDefault
		End Get
		Set(ByVal Value As Integer)
			' Both checks are evaluated with Or. A value passes only when it is at or above an
			' enabled minimum and at or below an enabled maximum; values equal to a bound pass.
			If Not Me.checkMiniValueIsSafe(Value) _
			   Or Not Me.checkMaxValueIsSafe(Value) Then

				Throw New System.ApplicationException("値が適切でありません")
			End If

			Me.intDefault = Value

		End Set
	End Property

	''' <summary>
	''' 保持している整数値の取得または設定を行います。
	''' </summary>
	''' <value>保持している整数値を表す整数です。</value>
	''' <returns>保持している整数値を表す整数です。</returns>
	''' <remarks></remarks>
	Public Property Value() As Integer
		Get
			Return Me.intValue
		End Get
		Set(ByVal Value As Integer)
			' A rejected value throws before any field changes, leaving intValue and the changed
			' flag as they were.
			If Not Me.checkMiniValueIsSafe(Value) _
			   Or Not Me.checkMaxValueIsSafe(Value) Then

				Throw New System.ApplicationException("値が適切でありません")
			End If

			Me.intValue = Value
			Me.blnValueChanged = True

		End Set
	End Property

	''' <summary>
	''' 保持できる整数値の最小値の取得または設定を行います。
	''' </summary>
	''' <value>整数値保持の条件となる最小値を表す整数です。</value>
	''' <returns>整数値保持の条件となる最小値を表す整数です。</returns>
	''' <remarks>値を設定すると、最小値による比較が有効になります。CheckMini プロパティで比較を行うかどうか切り替えます。</remarks>
	Public Property MiniValue() As Integer
		Get
			Return Me.intMini
		End Get
		Set(ByVal Value As Integer)
			Me.intMini = Value
			Me.blnCheckMini = True
		End Set
	End Property

	''' <summary>
	''' 保持できる整数値の最小値による比較を行うかどうかの取得または設定を行います。
	''' </summary>
	''' <value>True の場合、最小値による比較を行います。False の場合、最小値による比較を行いません。</value>
	''' <returns>True の場合、最小値による比較を行います。False の場合、最小値による比較を行いません。</returns>
	''' <remarks></remarks>
	Public Property CheckMini() As Boolean
		Get
			Return Me.blnCheckMini
		End Get
		Set(ByVal Value As Boolean)
			Me.blnCheckMini = Value
		End Set
	End Property

	''' <summary>
	''' 保持できる整数値の最大値の取得または設定を行います。
	''' </summary>
	''' <value>整数値保持の条件となる最大値を表す整数です。</value>
	''' <returns>整数値保持の条件となる最大値を表す整数です。</returns>
	''' <remarks>値を設定すると、最大値による比較が有効になります。CheckMax プロパティで比較を行うかどうか切り替えます。</remarks>
	Public Property MaxValue() As Integer
		Get
			Return Me.intMax
		End Get
		Set(ByVal Value As Integer)
			Me.intMax = Value
			Me.blnCheckMax = True
		End Set
	End Property

	''' <summary>
	''' 保持できる整数値の最大値による比較を行うかどうかの取得または設定を行います。
	''' </summary>
	''' <value>True の場合、最大値による比較を行います。False の場合、最大値による比較を行いません。</value>
	''' <returns>True の場合、最大値による比較を行います。False の場合、最大値による比較を行いません。</returns>
	''' <remarks></remarks>
	Public Property CheckMax() As Boolean
		Get
			Return Me.blnCheckMax
		End Get
		Set(ByVal Value As Boolean)
			Me.blnCheckMax = Value
		End Set
	End Property

	''' <summary>
	''' 指定された整数値が既に設定されている最小値を満たしているかどうかを表す値を返します。
	''' </summary>
	''' <param name="value">最小値を満たしているかを調べる値となる整数です。</param>
	''' <returns>True の場合、最小値を満たしています。False の場合、最小値を満たしていません。</returns>
	''' <remarks>最小値による比較が無効であった場合、常に True を返します。</remarks>
	Protected Function checkMiniValueIsSafe(ByVal value As Integer) As Boolean

		' With the minimum check off this always returns True. With minimum 5 enabled, 4 returns
		' False and 5 returns True.
		If Me.blnCheckMini Then
			If value < Me.intMini Then
				Return False
			End If
		End If

		Return True

	End Function

	''' <summary>
	''' 指定された整数値が既に設定されている最大値を満たしているかどうかを表す値を返します。
	''' </summary>
	''' <param name="value">最大値を満たしているかを調べる値となる整数です。</param>
	''' <returns>True の場合、最大値を満たしています。False の場合、最大値を満たしていません。</returns>
	''' <remarks>最大値による比較が無効であった場合、常に True を返します。</remarks>
	Protected Function checkMaxValueIsSafe(ByVal value As Integer) As Boolean

		If Me.blnCheckMax Then
			' With maximum 10 enabled, 10 returns True and 11 returns False; with the check off
			' any value returns True.
			If Me.intMax < value Then
				Return False
			End If
		End If

		Return True

	End Function

End Class

''' <summary>
''' 文字列を保持する機能を提供します。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class StringOption : Inherits UserOptionBase

	''' <summary>
	''' 既定の文字列を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strDefault As String

	''' <summary>
	''' 保持している文字列を保持するための変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strValue As String

	''' <summary>
	''' コンテナ(appsec)を引数で初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <remarks></remarks>
	Friend Sub New(ByRef appsec As IApplicationSection)

		' Uses an empty key and does not call LoadSetting, so a subclass can set its own state and
		' key before loading.
		MyBase.New(appsec, "")

	End Sub

	''' <summary>
	''' コンテナ(appsec)・レジストリのキー名(key)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。既定の文字列は、defaultValue に設定されています。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定値のレジストリキー名を表します。</param>
	''' <param name="defaultValue">文字列の既定値を表します。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   Optional ByVal defaultValue As String = "", _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		MyBase.New(appsec, key)

		' The policy and default are set before LoadSetting because the default is the fallback
		' text and the repair value.
		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		Me.DefaultValue = defaultValue
		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

		Dim RepairSetting As Boolean = False

		Try
			' ReadKeyValue returns the stored text or the default, and no conversion follows, so
			' this path fails only when the store itself throws.
			Me.Value = Me.myAppSection.ReadKeyValue( _
					Me.strKeyName, _
					Me.strDefault _
				)

			Me.blnValueChanged = False
		Catch ex As System.Exception
			' Restores the default and leaves the changed flag as it was; whether the SaveSetting
			' below writes therefore follows that flag and the policy.
			Me.strValue = Me.strDefault

			If ErrorOverwrite Then
				Me.SaveSetting()
				RepairSetting = True
			End If
		End Try

		Return RepairSetting

	End Function

	Public Overrides Sub ResetSetting()

		Me.strValue = Me.strDefault
		Me.blnValueChanged = True

	End Sub

	Public Overrides Sub SaveSetting()


		With Me.myAppSection
			Try
				' Same write rule as the other options: skipped only when the change-only policy
				' is on and nothing has changed.
				If (Me.blnWriteInValueChangedOnly AndAlso Me.blnValueChanged) _
				   Or Not Me.blnWriteInValueChangedOnly Then

					Me.myAppSection.WriteKeyValue(Me.strKeyName, Me.strValue)
					Me.blnValueChanged = False
				End If
			Catch ex As System.Exception

			End Try
		End With

	End Sub


	''' <summary>
	''' 保持している文字列の取得または設定を行います。
	''' </summary>
	''' <value>保持している文字列を表す文字列です。</value>
	''' <returns>保持している文字列を表す文字列です。</returns>
	''' <remarks></remarks>
	Public Property Value() As String
		Get
			Return Me.strValue
		End Get
		Set(ByVal Value As String)
			Me.strValue = Value
			' Any assignment, including one of an equal string, marks the option changed.
			Me.blnValueChanged = True
		End Set
	End Property

	''' <summary>
	''' 既定の文字列の取得または設定を行います。
	''' </summary>
	''' <value>既定の文字列を表す 文字列です。</value>
	''' <returns>既定の文字列を表す 文字列です。</returns>
	''' <remarks></remarks>
	Public Property DefaultValue() As String
		Get
			Return Me.strDefault
		End Get
		Set(ByVal Value As String)
			Me.strDefault = Value
		End Set
	End Property

End Class

''' <summary>
''' 暗号化されたデータを保持する文字列を提供します。文字列は暗号化された状態でアプリケーションレジストリに保持されます。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public NotInheritable Class EncipheredStringOption : Inherits StringOption

	''' <summary>
	''' The key and IV text are handed to a new EncipheredText on every encipher and decipher, so
	''' both must be set before the first LoadSetting.
	''' </summary>
	Private strKeyString As String
	Private strIVString As String

	''' <summary>
	''' コンテナ(appsec)の初期値、暗号化生成用の鍵、初期化ベクトル、既定値(defaultValue)・値を保存するか否か(WriteInValueChangedOnly)を引数でそれぞれの初期値とする新しいインスタンスを初期化します。既定の文字列は、defaultValue に設定されています。
	''' </summary>
	''' <param name="appsec">設定情報が属する場所を表す IApplicationSection オブジェクトです。</param>
	''' <param name="key">設定キーを表します。</param>
	''' <param name="EncKey">暗号化生成用の鍵を表します。</param>
	''' <param name="EncIV">暗号化生成用の初期化ベクトルを表します。</param>
	''' <param name="defaultValue">文字列の既定値を表します。</param>
	''' <param name="WriteInValueChangedOnly">値を保存するか否かを表します。</param>
	''' <remarks></remarks>
	Public Sub New(ByRef appsec As IApplicationSection, _
				   ByVal key As String, _
				   ByVal EncKey As String, _
				   ByVal EncIV As String, _
				   Optional ByVal defaultValue As String = "", _
				   Optional ByVal WriteInValueChangedOnly As Boolean = True)

		' Uses the constructor that does not load, so the key name, default, policy, key and IV
		' are all in place first. The loading constructor would call this class's LoadSetting
		' before strKeyString and strIVString were set.
		MyBase.New(appsec)

		Me.KeyName = key
		Me.DefaultValue = defaultValue
		Me.WriteInValueChangedOnly = WriteInValueChangedOnly

		Me.strKeyString = EncKey
		Me.strIVString = EncIV

		Me.LoadSetting(True)

	End Sub

	''' <summary>
	''' 設定情報の読込を行います。
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

		Dim RepairSetting As Boolean = False

		Try
			Dim strDefaultString As String = ""

			' A non-empty default is enciphered before being passed as fallback, so a missing key
			' goes through DecipherString like stored text and comes back as the plain default.
			If Me.strDefault <> "" Then
				strDefaultString = Me.EncipherString(Me.strDefault)
			End If


			Dim strTempString As String = Me.myAppSection.ReadKeyValue( _
				Me.strKeyName, _
				strDefaultString _
			)

			' Any exception from deciphering goes to the catch, which restores the plain default
			' and, when ErrorOverwrite is set, saves again.
			Me.Value = Me.DecipherString(strTempString)

			Me.blnValueChanged = False
		Catch ex As System.Exception
			Me.strValue = Me.strDefault

			If ErrorOverwrite Then
				Me.SaveSetting()
				RepairSetting = True
			End If
		End Try

		Return RepairSetting

	End Function

	Public Overrides Sub SaveSetting()

		With Me.myAppSection
			Try
				If (Me.blnWriteInValueChangedOnly AndAlso Me.blnValueChanged) _
				   Or Not Me.blnWriteInValueChangedOnly Then

					' Only the enciphered form reaches the store; strValue in memory stays plain,
					' and enciphering errors are discarded with the others.
					Me.myAppSection.WriteKeyValue( _
									Me.strKeyName, _
									Me.EncipherString(Me.strValue) _
								)

					Me.blnValueChanged = False
				End If
			Catch ex As System.Exception

			End Try
		End With

	End Sub

	''' <summary>
	''' 指定された文字列を暗号化して返します。
	''' </summary>
	''' <param name="strText">暗号化の対象となるデータを持つ文字列です。</param>
	''' <returns>暗号化された文字列を返します。</returns>
	''' <remarks></remarks>
	Private Function EncipherString(ByVal strText As String) As String

		' A new EncipheredText is built on each call from the same stored key and IV, so
		' enciphering and deciphering use matching settings.
		Dim crypto As New MyDocumentCreator.Data.EncipheredText(Me.strKeyString, Me.strIVString)
		Return crypto.GetEnciphered(strText)

	End Function

	''' <summary>
	''' 暗号化された文字列を解き、元の文字列を返します。
	''' </summary>
	''' <param name="strText">解読の対象となるデータを持つ文字列です。</param>
	''' <returns>解読された文字列を返します。</returns>
	''' <remarks></remarks>
	Private Function DecipherString(ByVal strText As String) As String

		Dim crypto As New MyDocumentCreator.Data.EncipheredText(Me.strKeyString, Me.strIVString)
		Return crypto.GetDeciphered(strText)

	End Function

	''' <summary>
	''' 指定された文字列をハッシュ化して返します。
	''' </summary>
	''' <param name="strText">ハッシュ化の対象となるデータを持つ文字列です。</param>
	''' <returns>ハッシュ化された文字列を返します。</returns>
	''' <remarks></remarks>
	Private Function HashString(ByVal strText As String) As String

		Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider

		' MD5 over the UTF-8 bytes gives a 16-byte hash, which Base64 turns into a 24-character
		' string; equal texts always produce equal results.
		Dim bytHash As Byte() = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strText))
		Return System.Convert.ToBase64String(bytHash)

	End Function

	''' <summary>
	''' 暗号化された文字列の取得を行います。
	''' </summary>
	''' <returns>暗号化された文字列です。</returns>
	''' <remarks></remarks>
	Public ReadOnly Property EncipheredValue() As String
		Get
			' Computed on each read from the plain value in memory; the store is not consulted.
			Return Me.EncipherString(Me.strValue)
		End Get
	End Property

	''' <summary>
	''' ハッシュ化された文字列の取得を行います。
	''' </summary>
	''' <returns>ハッシュ化された文字列です。</returns>
	''' <remarks></remarks>
	Public ReadOnly Property HashValue() As String
		Get
			' Hashes the plain in-memory value on each read, so it changes whenever Value changes.
			Return Me.HashString(Me.strValue)
		End Get
	End Property


End Class

End Namespace
