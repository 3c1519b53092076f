''' <summary>
''' Holds an Integer setting under one key, with optional inclusive lower and upper limits. Setting
''' MiniValue or MaxValue turns the matching check on. Value and DefaultValue then both throw on
''' numbers outside the enabled limits. Constructors set the limits before the default, so the
''' default is checked against them, and only then call LoadSetting.
''' </summary>
Public Class IntegerOption
  Inherits UserOptionBase

  Protected intDefault As Integer
  Protected intValue As Integer

  Protected intMini As Integer
  Protected blnCheckMini As Boolean = False

  Protected intMax As Integer
  Protected blnCheckMax As Boolean = False

  ''' <summary>
  ''' Chooses whether the single limit passed to the second constructor is a minimum or a maximum.
  ''' </summary>
  Public Enum LIMITWAY
    MINI
    MAX
  End Enum

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 Optional ByVal defaultValue As Integer = 0, _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub


  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 ByVal MiniOrMax As Integer, ByVal limit As LIMITWAY, _
                 Optional ByVal defaultValue As Integer = 0, _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Select Case limit
      Case LIMITWAY.MINI
        Me.MiniValue = MiniOrMax
      Case LIMITWAY.MAX
        Me.MaxValue = MiniOrMax
    End Select

    ' The default must lie within the limit. With the optional default of 0 and a minimum of 5,
    ' this line throws and the object is not constructed.
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  Public Sub New(ByRef appsec As IApplicationSection, _
                 ByVal key As String, _
                 ByVal mini As Integer, ByVal max As Integer, _
                 Optional ByVal defaultValue As Integer = 0, _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Me.MiniValue = mini
    Me.MaxValue = max

    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean
    Dim blnRes As Boolean = False
    Try
      With Me
        ' A stored number outside the limits makes the Value setter throw, so it is handled like
        ' unreadable text. With limits 1 to 10, a stored "15" leaves intValue at the default, and
        ' the default is written over it when ErrorOverwrite is True.
        .Value = CInt(myAppSection.ReadKeyValue(strKeyName, intDefault.ToString()))
      End With
      blnValueChanged = False
    Catch ex As Exception

      ' Assigns the field directly, skipping the range checks that the default already met when it
      ' was set.
      intValue = intDefault
      blnValueChanged = True

      If ErrorOverwrite = True Then
        Me.SaveSetting()
        blnRes = True
      End If
    End Try
    Return blnRes
  End Function

  Public Overrides Sub SaveSetting()
    Try
      If blnWriteInValueChangedOnly = False OrElse blnValueChanged = True Then
        myAppSection.WriteKeyValue(strKeyName, intValue.ToString())
        blnValueChanged = False
      End If
    Catch ex As Exception
    End Try
  End Sub

  Public Overrides Sub ResetSetting()
    intValue = intDefault
    blnValueChanged = True
  End Sub


  Public Property DefaultValue() As Integer
    Get
      Return intDefault
    End Get
    Set(ByVal value As Integer)
      ' Or evaluates both checks, and either one failing rejects the value.
      If checkMiniValueIsSafe(value) = False Or checkMaxValueIsSafe(value) = False Then
        Throw New ApplicationException("値が適切でありません")
      End If
      intDefault = value
    End Set
  End Property

  Public Property Value() As Integer
    Get
      Return intValue
    End Get
    Set(ByVal value As Integer)
      If checkMiniValueIsSafe(value) = False Or checkMaxValueIsSafe(value) = False Then
        Throw New ApplicationException("値が適切でありません")
      End If
      intValue = value
      blnValueChanged = True
    End Set
  End Property

  Public Property MiniValue() As Integer
    Get
      Return intMini
    End Get
    Set(ByVal value As Integer)
      ' Changing a limit does not recheck the current value or the default.
      intMini = value
      blnCheckMini = True
    End Set
  End Property

  Public Property CheckMini() As Boolean
    Get
      Return blnCheckMini
    End Get
    Set(ByVal value As Boolean)
      ' Turning a check off keeps the stored limit, so turning it back on restores the same bound.
      blnCheckMini = value
    End Set
  End Property

  Public Property MaxValue() As Integer
    Get
      Return intMax
    End Get
    Set(ByVal value As Integer)
      intMax = value
      blnCheckMax = True
    End Set
  End Property

  Public Property CheckMax() As Boolean
    Get
      Return blnCheckMax
    End Get
    Set(ByVal value As Boolean)
      blnCheckMax = value
    End Set
  End Property


  Protected Function checkMiniValueIsSafe(ByVal value As Integer) As Boolean
    If blnCheckMini = True Then
      ' The bound is inclusive: with a minimum of 1, a value of 1 passes and 0 fails.
      If value < intMini Then
        Return False
      End If
    End If
    Return True
  End Function

  Protected Function checkMaxValueIsSafe(ByVal value As Integer) As Boolean
    If blnCheckMax = True Then
      If intMax < value Then
        Return False
      End If
    End If
    Return True
  End Function


End Class
