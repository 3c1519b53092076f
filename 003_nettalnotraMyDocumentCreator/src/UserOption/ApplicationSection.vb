' Stores named string settings behind IApplicationSection in three ways: through the Visual Basic
' GetSetting and SaveSetting functions, or directly in a registry key under the current user or
' local machine hive. For the two registry stores, the shared base class keeps the company,
' product and section names together with one open section key. The constructor and each name
' setter call refreshRegistryKey, whose override picks the hive and passes it to openSectionKey,
' so reads and writes go to the path built from the latest names. The Visual Basic store has no
' company level and rejects the Company property.
Imports Microsoft.Win32
Imports System.Security.Permissions


Namespace UserOption

''' <summary>
''' Visual Basic の組み込み関数を使用して、設定情報をアプリケーションのレジストリにて管理するための機能を持つクラスです。
''' </summary>
''' <remarks>Visual Basic の GetSetting ステートメント, SaveSetting ステートメントを使用します。</remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class VBApplicationSection : Implements IApplicationSection

	''' <summary>
	''' アプリケーションの製品名を表す文字列を保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strProduct As String

	''' <summary>
	''' アプリケーションの設定保存情報が属するセクション名を保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strSection As String

	''' <summary>
	''' 引数で指定された値をそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="ProductName">アプリケーションの製品名を表す文字列です。</param>
	''' <param name="SectionName">アプリケーションの設定保存情報が属するセクション名です。この引数を省略した場合、Option が適用されます。</param>
	''' <remarks></remarks>
	Public Sub New(ByVal ProductName As String, _
				   Optional ByVal SectionName As String = "Option")

		' Both names are only stored and nothing is opened here; GetSetting and SaveSetting take
		' them on every call, so a change to Product or Section applies from the next read or
		' write.
		Me.strProduct = ProductName
		Me.strSection = SectionName

	End Sub

	Public Property Product() As String _
		Implements IApplicationSection.Product
		Get
			Return strProduct
		End Get
		Set(ByVal Value As String)
			strProduct = Value
		End Set
	End Property

	Public Property Section() As String _
		Implements IApplicationSection.Section
		Get
			Return strSection
		End Get
		Set(ByVal Value As String)
			strSection = Value
		End Set
	End Property

	''' <summary>
	''' 常に例外を発生します。
	''' </summary>
	''' <remarks>このプロパティは Visual Basic の組み込み関数を使用するため、常に例外が発生します。</remarks>
	Public Property Company() As String _
		Implements IApplicationSection.Company
		Get
			' Get and set both throw because GetSetting and SaveSetting take only an application
			' name, a section and a key, leaving no company level to map this property to.
			Throw New System.Exception("Company プロパティはサポートされていません")
		End Get
		Set(ByVal Value As String)
			Throw New System.Exception("Company プロパティはサポートされていません")
		End Set
	End Property

	Public Function ReadKeyValue(ByVal key As String, _
								 ByVal defaultvalue As String) As String _
		Implements IApplicationSection.ReadKeyValue

		' GetSetting reads product\section\key under the current user's Visual Basic
		' program-settings area of the registry and returns defaultvalue when the key is absent,
		' so a first run yields the default rather than an error.
		Return GetSetting(strProduct, strSection, key, defaultvalue)

	End Function

	Public Sub WriteKeyValue(ByVal key As String, _
							 ByVal value As String) _
		Implements IApplicationSection.WriteKeyValue

		' SaveSetting creates the product and section keys when they are missing and stores the
		' value as a string.
		SaveSetting(strProduct, strSection, key, value)

	End Sub

End Class


''' <summary>
''' アプリケーションの製品情報を持ち、アプリケーションの設定保存情報を保持し管理するための機能の
''' ベースとなるクラスです。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.InheritanceDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public MustInherit Class RegistryApplicationSectionBase : Implements IApplicationSection

	''' <summary>
	''' アプリケーションが属する製作者を表す文字列を保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strCompany As String

	''' <summary>
	''' アプリケーションの製品名を表す文字列を保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strProduct As String

	''' <summary>
	''' アプリケーションの設定保存情報が属するセクション名を保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected strSection As String

	''' <summary>
	''' セクション情報をレジストリから探すためのベースノードを保持する変数です。
	''' </summary>
	''' <remarks></remarks>
	Protected myRegistryKey As RegistryKey

	''' <summary>
	''' 製作者、製品名と組み合わせて検索する RegistryKey オブジェクトを最新の状態にして myRegistryKey に格納します。
	''' </summary>
	''' <remarks></remarks>
	Protected MustOverride Sub refreshRegistryKey()

	''' <summary>
	''' regKey\Software\製作者\製品名\セクション を開いて（なければ作って）myRegistryKey に格納します。
	''' 前のセクションのキーと、途中の階層のキーは閉じます。
	''' </summary>
	Protected Sub openSectionKey(ByVal regKey As RegistryKey)
		' The previous section key is closed first, so each instance holds at most one open handle
		' even though every name change reopens the path.
		If myRegistryKey IsNot Nothing Then myRegistryKey.Close()
		' CreateSubKey opens each level for writing and creates it when missing. The Software,
		' company and product keys only lead to the next level and are disposed at End Using,
		' while the section key returned inside the block stays open in myRegistryKey. Where the
		' caller cannot write to the hive, CreateSubKey throws and the exception reaches whoever
		' called the constructor or setter.
		Using regSoftware As RegistryKey = regKey.CreateSubKey("Software"), _
			  regCompany As RegistryKey = regSoftware.CreateSubKey(Me.strCompany), _
			  regProduct As RegistryKey = regCompany.CreateSubKey(Me.strProduct)
			myRegistryKey = regProduct.CreateSubKey(Me.strSection)
		End Using
	End Sub

	''' <summary>
	''' 引数で指定された値をそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="company">アプリケーションが属する製作者を表す文字列です。</param>
	''' <param name="product">アプリケーションの製品名を表す文字列です。</param>
	''' <param name="section">アプリケーションの設定保存情報が属するセクション名です。この引数を省略した場合、Option が適用されます。</param>
	''' <remarks></remarks>
	Public Sub New(ByVal company As String, _
				   ByVal product As String, _
				   Optional ByVal section As String = "Option")

		' The fields are assigned before refreshRegistryKey because the override builds the path
		' from them. The override runs before any derived constructor body, so it may rely only on
		' these base fields.
		Me.strCompany = company
		Me.strProduct = product
		Me.strSection = section

		refreshRegistryKey()

	End Sub

	Public Property Company() As String _
		Implements IApplicationSection.Company
		Get
			Return strCompany
		End Get
		Set(ByVal Value As String)
			strCompany = Value
			' Reopens the section key at once so that later reads and writes follow the new
			' company name; Product and Section do the same.
			refreshRegistryKey()
		End Set
	End Property

	Public Property Product() As String _
		Implements IApplicationSection.Product
		Get
			Return strProduct
		End Get
		Set(ByVal Value As String)
			strProduct = Value
			refreshRegistryKey()
		End Set
	End Property

	Public Function ReadKeyValue(ByVal key As String, _
								 ByVal defaultvalue As String) As String _
		Implements IApplicationSection.ReadKeyValue

		' GetValue returns defaultvalue when the value name is missing, and ToString turns
		' non-string registry data into text. If the value is missing and defaultvalue is Nothing,
		' ToString is called on Nothing and throws.
		Return myRegistryKey.GetValue(key, defaultvalue).ToString

	End Function

	Public Property Section() As String _
		Implements IApplicationSection.Section
		Get
			Return strSection
		End Get
		Set(ByVal Value As String)
			strSection = Value
			refreshRegistryKey()
		End Set
	End Property

	Public Sub WriteKeyValue(ByVal key As String, _
							 ByVal value As String) _
		Implements IApplicationSection.WriteKeyValue

		' Passing a String makes SetValue store a registry string value in the section key that is
		' currently open.
		myRegistryKey.SetValue(key, value)

	End Sub

End Class

''' <summary>
''' ログオンユーザのレジストリを参照し、アプリケーション設定情報の管理の機能を持つクラスです。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class CurrentUserApplicationSection : Inherits RegistryApplicationSectionBase

	''' <summary>
	''' 引数で指定された値をそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="company">アプリケーションが属する製作者を表す文字列です。</param>
	''' <param name="product">アプリケーションの製品名を表す文字列です。</param>
	''' <param name="section">アプリケーションの設定保存情報が属するセクション名です。この引数を省略した場合、Option が適用されます。</param>
	''' <remarks>この製品は、製作者、アプリケーション名をアカウント単位でレジストリに保存するため、レジストリ書き込み権限の無い場合に不具合を起こすことや、Windows ユーザーアカウント管理画面上で製作者、アプリケーション名のパスの不在を指摘される場合があることを御承知置き下さい。</remarks>
	Public Sub New(ByVal company As String, _
				   ByVal product As String, _
				   Optional ByVal section As String = "Option")

		MyBase.New(company, product, section)

	End Sub

	Protected Overrides Sub refreshRegistryKey()

		' Using the current user hive gives the path
		' HKEY_CURRENT_USER\Software\company\product\section, so each account keeps its own copy.
		Dim regKey As RegistryKey = Registry.CurrentUser

		Me.openSectionKey(regKey)

	End Sub

End Class

''' <summary>
''' ローカルマシンのレジストリを参照し、アプリケーション設定情報の管理の機能を持つクラスです。
''' </summary>
''' <remarks></remarks>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:= _
 "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
 "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
 "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
 "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
 "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
Public Class LocalMachineApplicationSection : Inherits RegistryApplicationSectionBase

	''' <summary>
	''' 引数で指定された値をそれぞれの初期値とする新しいインスタンスを初期化します。
	''' </summary>
	''' <param name="company">アプリケーションが属する製作者を表す文字列です。</param>
	''' <param name="product">アプリケーションの製品名を表す文字列です。</param>
	''' <param name="section">アプリケーションの設定保存情報が属するセクション名です。この引数を省略した場合、Option が適用されます。</param>
	''' <remarks>それぞれの値は、新しいインスタンスの持つプロパティに初期値として格納されます。</remarks>
	Public Sub New(ByVal company As String, _
				   ByVal product As String, _
				   Optional ByVal section As String = "Option")

		MyBase.New(company, product, section)

	End Sub

	Protected Overrides Sub refreshRegistryKey()

		' Using the local machine hive gives one copy shared by all accounts; writable access
		' there normally needs administrative rights, otherwise openSectionKey throws.
		Dim regKey As RegistryKey = Registry.LocalMachine

		Me.openSectionKey(regKey)

	End Sub

End Class


End Namespace
