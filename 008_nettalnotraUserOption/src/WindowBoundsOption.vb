' Holds a window rectangle under one key, stored as four integer values with a suffix for left,
' top, width and height. The default is either a fixed rectangle or a size centered on the primary
' screen, worked out in getDefaultBounds each time it is needed. The Value setter enforces
' optional minimum and maximum sizes and, when CheckLocation is on, requires the rectangle to
' overlap some screen. LoadSetting relies on those checks to drop stored bounds that no longer
' fit. Constructors set the limits and the default before loading.
Imports System.Drawing
Imports System.Windows.Forms

Public Class WindowBoundsOption
  Inherits UserOptionBase

  Protected myScreen As Screen
  Protected rectBounds As Rectangle

  ''' <summary>
  ''' When True, the default location is computed from the primary screen instead of taken from
  ''' pointDefaultLocation.
  ''' </summary>
  Protected blnDefaultCenter As Boolean
  Protected pointDefaultLocation As Point
  Protected sizeDefault As Size

  ''' <summary>
  ''' No constructor sets this, so location checking stays off until CheckLocation is set True.
  ''' </summary>
  Protected blnCheckLocation As Boolean

  Protected sizeMini As Size
  Protected blnCheckMinimumSize As Boolean
  Protected sizeMax As Size
  Protected blnCheckMaximumSize As Boolean

  Public Const KEYPLUS_LEFT As String = "_LEFT"
  Public Const KEYPLUS_TOP As String = "_TOP"
  Public Const KEYPLUS_WIDTH As String = "_WIDTH"
  Public Const KEYPLUS_HEIGHT As String = "_HEIGHT"


  ''' <summary>
  ''' Chooses whether the single size passed to a constructor is a minimum or a maximum.
  ''' </summary>
  Public Enum LIMITWAY
    MINI
    MAX
  End Enum

  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, ByVal defaultValue As Rectangle, _
                 Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  '中央配置の場合
  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                 ByVal defaultSize As Size, _
          Optional ByVal WriteInValueChangedOnly As Boolean = True)

    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    ' DefaultSize does not clear center mode, so the default stays centered. Setting DefaultValue
    ' or DefaultLocation afterwards would turn it off.
    Me.DefaultIsCenter = True
    Me.DefaultSize = defaultSize
    LoadSetting()
  End Sub

  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
            ByVal MiniOrMax As Size, ByVal limit As LIMITWAY, _
           ByVal defaultValue As Rectangle, Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Select Case limit
      Case LIMITWAY.MINI
        Me.MinimumSize = MiniOrMax
      Case LIMITWAY.MAX
        Me.MaximumSize = MiniOrMax
    End Select
    ' Unlike Value, the default rectangle is not checked against the size limits.
    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  '中央配置の場合
  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                 ByVal MiniOrMax As Size, ByVal limit As LIMITWAY, _
                ByVal defaultSize As Size, _
                  Optional ByVal WriteInValueChangedOnly As Boolean = True)

    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Select Case limit
      Case LIMITWAY.MINI
        Me.MinimumSize = MiniOrMax
      Case LIMITWAY.MAX
        Me.MaximumSize = MiniOrMax
    End Select
    Me.DefaultIsCenter = True
    Me.DefaultSize = defaultSize
    LoadSetting()
  End Sub


  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
            ByVal mini As Size, ByVal max As Size, _
           ByVal defaultValue As Rectangle, Optional ByVal WriteInValueChangedOnly As Boolean = True)
    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Me.MinimumSize = mini
    Me.MaximumSize = max

    Me.DefaultValue = defaultValue
    LoadSetting()
  End Sub

  '中央配置の場合
  Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                 ByVal mini As Size, ByVal max As Size, _
                ByVal defaultSize As Size, _
                  Optional ByVal WriteInValueChangedOnly As Boolean = True)

    MyBase.New(appsec, key)
    Me.WriteInValueChangedOnly = WriteInValueChangedOnly

    Me.MinimumSize = mini
    Me.MaximumSize = max

    Me.DefaultIsCenter = True
    Me.DefaultSize = defaultSize
    LoadSetting()
  End Sub


  Public Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean
    Dim blnRes As Boolean = False

    ' The default is computed once per load, so the fallbacks and the catch path use the same
    ' rectangle.
    Dim defRect As Rectangle = getDefaultBounds()
    Dim src As New Rectangle

    Try
      ' Each coordinate falls back to the matching default part when its key is absent, and the
      ' Integer defaults are converted to text implicitly.
      Dim pointLocation As Point = New Point( _
        CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_LEFT, defRect.Left)), _
        CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_TOP, defRect.Top)))

      src.Location = pointLocation

      Dim sizeLocation As Size = New Size( _
        CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_WIDTH, defRect.Width)), _
        CInt(myAppSection.ReadKeyValue(strKeyName & KEYPLUS_HEIGHT, defRect.Height)))

      src.Size = sizeLocation

      ' Assigning through Value applies the size and screen checks. Stored bounds that fail them
      ' throw, and the default is used instead.
      Me.Value = src

      blnValueChanged = False
    Catch ex As Exception
      ' The default is assigned directly, so it skips those checks.
      rectBounds = defRect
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
          myAppSection.WriteKeyValue(strKeyName & KEYPLUS_LEFT, rectBounds.Left)
          myAppSection.WriteKeyValue(strKeyName & KEYPLUS_TOP, rectBounds.Top)
          myAppSection.WriteKeyValue(strKeyName & KEYPLUS_WIDTH, rectBounds.Width)
          myAppSection.WriteKeyValue(strKeyName & KEYPLUS_HEIGHT, rectBounds.Height)
        End If
        ' This sits outside the If, so the flag is cleared even when nothing was written.
        blnValueChanged = False
      Catch ex As Exception
      End Try
    End With
  End Sub

  Public Overrides Sub ResetSetting()
    ' The default is recomputed rather than cached, so a centered default follows the primary
    ' screen's size at the time of the reset.
    rectBounds = getDefaultBounds()
    blnValueChanged = True
  End Sub

  Public Property Value() As Rectangle
    Get
      Return rectBounds
    End Get
    Set(ByVal value As Rectangle)
      '最小サイズチェック
      If blnCheckMinimumSize = True Then
        ' Either dimension below the minimum fails. A 300x500 rectangle against a 400x400 minimum
        ' is rejected for its width.
        If value.Size.Width < sizeMini.Width OrElse _
        value.Size.Height < sizeMini.Height Then
          Throw New ApplicationException("サイズが最小サイズ未満です")
        End If
      End If
      '最大サイズチェック
      If blnCheckMaximumSize = True Then
        If value.Size.Width > sizeMax.Width OrElse _
        value.Size.Height > sizeMax.Height Then
          Throw New ApplicationException("サイズが最大サイズを超えています")
        End If
      End If

      'ロケーション範囲チェック
      If blnCheckLocation = True Then

        Dim blnOK As Boolean = False

        ' Overlap with any one screen's bounds is enough, so a window that lies mostly off-screen
        ' still passes if part of it is on a screen.
        For Each s As Screen In Screen.AllScreens
          Dim r As Rectangle = s.Bounds

          If r.IntersectsWith(value) = True Then
            blnOK = True
            Exit For
          End If
        Next
        If blnOK = True Then
          rectBounds = value
        Else
          Throw New ApplicationException(" 現在のディスプレイの範囲外です ")
        End If
      End If
      blnValueChanged = True

      ' Reached only after every enabled check passes; a failed check throws before the field
      ' changes.
      rectBounds = value
    End Set
  End Property

  Public Property CheckLocation() As Boolean
    Get
      Return blnCheckLocation
    End Get
    Set(ByVal value As Boolean)
      blnCheckLocation = value
    End Set
  End Property

  Protected Function getDefaultBounds() As Rectangle
    Dim defrectBounds As New Rectangle

    defrectBounds.Size = sizeDefault


    If blnDefaultCenter = True Then
      Dim pointLocation As Point
      With Screen.PrimaryScreen
        ' Uses only the screen size, so the location is measured from the origin. With a 1920x1080
        ' screen and an 800x600 size, the location is (560, 240).
        pointLocation = New Point( _
            CInt((.Bounds.Size.Width - defrectBounds.Size.Width) / 2), _
            CInt((.Bounds.Size.Height - defrectBounds.Size.Height) / 2))

        defrectBounds.Location = pointLocation
      End With
    Else
      defrectBounds.Location = pointDefaultLocation
    End If

    Return defrectBounds
  End Function


  Public Property DefaultIsCenter() As Boolean
    Get
      Return blnDefaultCenter
    End Get
    Set(ByVal value As Boolean)
      blnDefaultCenter = value
    End Set
  End Property

  Public Property DefaultLocation() As Point
    Get
      Return pointDefaultLocation
    End Get
    Set(ByVal value As Point)
      pointDefaultLocation = value
      ' An explicit location turns off center mode.
      blnDefaultCenter = False
    End Set
  End Property

  Public Property DefaultSize() As Size
    Get
      Return sizeDefault
    End Get
    Set(ByVal value As Size)
      sizeDefault = value
    End Set
  End Property


  Public Property DefaultValue() As Rectangle
    Get
      Dim rect As Rectangle
      ' Returns the stored location even in center mode, because the centered position is worked
      ' out only in getDefaultBounds.
      rect = New Rectangle(pointDefaultLocation, sizeDefault)
      Return rect
    End Get
    Set(ByVal defaultValue As Rectangle)
      pointDefaultLocation = defaultValue.Location
      sizeDefault = defaultValue.Size
      ' Supplying an explicit rectangle turns off center mode.
      blnDefaultCenter = False
    End Set
  End Property

  Public Property MinimumSize() As Size
    Get
      Return sizeMini
    End Get
    Set(ByVal value As Size)
      sizeMini = value
      ' Setting a limit turns its check on. CheckMinimumSize can turn the check off again while
      ' keeping the size.
      blnCheckMinimumSize = True
      Return
    End Set
  End Property

  Public Property CheckMinimumSize() As Boolean
    Get
      Return blnCheckMinimumSize
    End Get
    Set(ByVal value As Boolean)
      blnCheckMinimumSize = value
    End Set
  End Property

  Public Property MaximumSize() As Size
    Get
      Return sizeMax
    End Get
    Set(ByVal value As Size)
      sizeMax = value
      blnCheckMaximumSize = True
    End Set
  End Property

  Public Property CheckMaximumSize() As Boolean
    Get
      Return blnCheckMaximumSize
    End Get
    Set(ByVal value As Boolean)
      blnCheckMaximumSize = value
    End Set
  End Property


End Class
