' Persists one window rectangle as four integer entries (left, top, width and height) under a key
' prefix in an IApplicationSection. It checks the rectangle against optional minimum and maximum
' sizes and, if enabled, against the attached screens. Each constructor sets the write policy, any
' size limits and the default bounds, then calls LoadSetting, so limits are in place before
' loading. LoadSetting goes through the Value setter, so stored values that fail parsing or checks
' fall back to getDefaultBounds. SaveSetting writes rectBounds back, and ResetSetting restores the
' defaults in memory only.
Option Strict On

Namespace UserOption
    ''' <summary>
    ''' Code that links to this class must carry the strong name whose public key is given here; the
    ''' check is made at link time against the immediate caller.
    ''' </summary>
    <System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:= _
    "0x0024000004800000940000000602000000240000525341310004000001000100B1" & _
    "7BE1B083E7C29C638A7CE264C00B6788A376A5AC5D5C6DB1CBA7EFC0CD7F72A3DD12" & _
    "48BB4CBAEB92510830EC9C61C22F1582BCEB0314B9F696CD668BBFCB4982A24DB7A3" & _
    "BBE3E9ABC145F968515802FA875D36234D313C2D73B954DCA7D260BD5340CEF2AB5D" & _
    "BB88334C37B8FF5D34B19F6B33F174B6EB87EBA6A4266FA3C1")> _
    Public Class WindowBoundsOption
        Inherits UserOptionBase

        Protected myScreen As Windows.Forms.Screen
        ''' <summary>
        ''' Current bounds, written by the Value setter and by the load fallback and persisted by
        ''' SaveSetting.
        ''' </summary>
        Protected rectBounds As Rectangle
        ''' <summary>
        ''' When True, getDefaultBounds centres the default size on the primary screen and ignores
        ''' pointDefaultLocation.
        ''' </summary>
        Protected blnDefaultCenter As Boolean
        Protected pointDefaultLocation As Point
        Protected sizeDefault As Size
        ''' <summary>
        ''' Off by default and set only through CheckLocation, so the load done inside each
        ''' constructor never applies the screen check.
        ''' </summary>
        Protected blnCheckLocation As Boolean

        ''' <summary>
        ''' The Value setter enforces a size limit only while its check flag is True; assigning
        ''' MinimumSize or MaximumSize turns that flag on.
        ''' </summary>
        Protected sizeMini As Size
        Protected blnCheckMinimumSize As Boolean
        Protected sizeMax As Size
        Protected blnCheckMaximumSize As Boolean

        ''' <summary>
        ''' Suffixes appended to the key name, so a key of MAIN is stored as MAIN_LEFT, MAIN_TOP,
        ''' MAIN_WIDTH and MAIN_HEIGHT.
        ''' </summary>
        Public Const KEYPLUS_LEFT As String = "_LEFT"
        Public Const KEYPLUS_TOP As String = "_TOP"
        Public Const KEYPLUS_WIDTH As String = "_WIDTH"
        Public Const KEYPLUS_HEIGHT As String = "_HEIGHT"

        Public Enum LIMITWAY
            MINI
            MAX
        End Enum

        Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                       ByVal defaultValue As Rectangle, _
                       Optional ByVal WriteInValueChangedOnly As Boolean = True)
            MyBase.New(appsec, key)
            Me.WriteInValueChangedOnly = WriteInValueChangedOnly
            Me.DefaultValue = defaultValue
            Me.LoadSetting()
        End Sub

        ''' <summary>
        ''' Uses a centred default: only the size is given, and getDefaultBounds derives the
        ''' position from the primary screen.
        ''' </summary>
        Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                       ByVal defaultSize As Size, _
                       Optional ByVal WriteInValueChangedOnly As Boolean = True)
            MyBase.New(appsec, key)
            Me.WriteInValueChangedOnly = WriteInValueChangedOnly
            ' DefaultSize turns centring off, so centring is turned on after it.
            Me.DefaultSize = defaultSize
            Me.DefaultIsCenter = True
            Me.LoadSetting()
        End Sub

        ''' <summary>
        ''' Applies the one limit chosen by limit before loading, so a stored size outside it
        ''' already falls back to the default during LoadSetting.
        ''' </summary>
        Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                       ByVal MiniOrMax As Size, ByVal limit As LIMITWAY, _
                       ByVal defaultValue As Rectangle, _
                       Optional ByVal WriteInValueChangedOnly As Boolean = True)
            MyBase.New(appsec, key)
            Me.WriteInValueChangedOnly = WriteInValueChangedOnly
            Select Case limit
                Case LIMITWAY.MINI
                    Me.MinimumSize = MiniOrMax
                Case LIMITWAY.MAX
                    Me.MaximumSize = MiniOrMax
            End Select
            Me.DefaultValue = defaultValue
            Me.LoadSetting()
        End Sub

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
            ' DefaultSize turns centring off, so centring is turned on after it.
            Me.DefaultSize = defaultSize
            Me.DefaultIsCenter = True
            Me.LoadSetting()
        End Sub

        Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                       ByVal mini As Size, ByVal max As Size, _
                       ByVal defaultValue As Rectangle, _
                       Optional ByVal WriteInValueChangedOnly As Boolean = True)
            MyBase.New(appsec, key)
            Me.WriteInValueChangedOnly = WriteInValueChangedOnly
            Me.MinimumSize = mini
            Me.MaximumSize = max
            Me.DefaultValue = defaultValue
            Me.LoadSetting()
        End Sub

        Public Sub New(ByRef appsec As IApplicationSection, ByVal key As String, _
                       ByVal mini As Size, ByVal max As Size, _
                       ByVal defaultSize As Size, _
                       Optional ByVal WriteInValueChangedOnly As Boolean = True)
            MyBase.New(appsec, key)
            Me.WriteInValueChangedOnly = WriteInValueChangedOnly
            Me.MinimumSize = mini
            Me.MaximumSize = max
            ' DefaultSize turns centring off, so centring is turned on after it.
            Me.DefaultSize = defaultSize
            Me.DefaultIsCenter = True
            Me.LoadSetting()
        End Sub

        ''' <summary>
        ''' Reads each coordinate with the matching default part as the fallback string, so a
        ''' missing entry yields that part of the default; the assembled rectangle is then validated
        ''' by assigning it to Value.
        ''' </summary>
        Overrides Function LoadSetting(Optional ByVal ErrorOverwrite As Boolean = True) As Boolean

            Dim ErrHappen As Boolean = False
            Dim blnTemp As Boolean
            Dim rectDefault As Rectangle = Me.getDefaultBounds()
            Dim rectTMP As Rectangle

            Try
                Dim location As New Point( _
                                CInt(Me.myAppSection.ReadKeyValue(Me.strKeyName & KEYPLUS_LEFT, CStr(rectDefault.Left))), _
                                CInt(Me.myAppSection.ReadKeyValue(Me.strKeyName & KEYPLUS_TOP, CStr(rectDefault.Top))))
                rectTMP.Location = location

                Dim sz As New Size( _
                                       CInt(Me.myAppSection.ReadKeyValue(Me.strKeyName & KEYPLUS_WIDTH, CStr(rectDefault.Width))), _
                                       CInt(Me.myAppSection.ReadKeyValue(Me.strKeyName & KEYPLUS_HEIGHT, CStr(rectDefault.Height))))
                rectTMP.Size = sz

                ' The setter applies the size and location checks; a failure throws into the Catch
                ' below.
                Me.Value = rectTMP

                ' The setter marked the value changed, but a value just read from storage is not a
                ' change, so the flag is cleared to avoid a needless rewrite.
                Me.blnValueChanged = False

            Catch ex As Exception
                ' A non-numeric entry that makes CInt throw, or a size that breaks a limit (width
                ' 250 against a 300x200 minimum), replaces the bounds with the defaults directly,
                ' without validation.
                Me.rectBounds = rectDefault
                ' Marked changed so that SaveSetting writes the defaults back even when only
                ' changed values are written.
                Me.blnValueChanged = True
                If ErrorOverwrite Then
                    Me.SaveSetting()
                    ErrHappen = True
                End If
            End Try

            Return blnTemp
        End Function

        ''' <summary>
        ''' Writes all four entries either when every save writes, or when only changes are written
        ''' and the value has changed; the changed flag is cleared afterwards in both cases.
        ''' </summary>
        Overrides Sub SaveSetting()

            With Me.myAppSection
                Try
                    If (Me.blnWriteInValueChangedOnly AndAlso Me.blnValueChanged) Or (Not Me.blnWriteInValueChangedOnly) Then
                        myAppSection.WriteKeyValue(Me.strKeyName & KEYPLUS_LEFT, CStr(Me.rectBounds.Left))
                        myAppSection.WriteKeyValue(Me.strKeyName & KEYPLUS_TOP, CStr(Me.rectBounds.Top))
                        myAppSection.WriteKeyValue(Me.strKeyName & KEYPLUS_WIDTH, CStr(Me.rectBounds.Width))
                        myAppSection.WriteKeyValue(Me.strKeyName & KEYPLUS_HEIGHT, CStr(Me.rectBounds.Height))
                    End If

                    Me.blnValueChanged = False

                Catch ex As Exception

                End Try
            End With

        End Sub

        ''' <summary>
        ''' Restores the default bounds in memory only; the changed flag makes the next SaveSetting
        ''' persist them.
        ''' </summary>
        Overrides Sub ResetSetting()

            Me.rectBounds = Me.getDefaultBounds()
            Me.blnValueChanged = True

        End Sub

#Region " Properties "

        Public Property [Value]() As Rectangle
            Get
                Return Me.rectBounds
            End Get
            Set(ByVal Value As Rectangle)
                ' Each dimension is checked separately: with a 300x200 minimum, a 320x150 value
                ' throws because its height is below 200, although its width passes.
                If Me.blnCheckMinimumSize Then
                    If (Value.Size.Width < Me.sizeMini.Width) OrElse (Value.Size.Height < Me.sizeMini.Height) Then
                        Throw New ApplicationException("サイズが最小サイズ未満です")
                    End If
                End If
                If Me.blnCheckMaximumSize Then
                    If (Value.Size.Width > Me.sizeMax.Width) OrElse (Value.Size.Height > Me.sizeMax.Height) Then
                        Throw New ApplicationException("サイズが最大サイズを超えています")
                    End If
                End If
                Dim scrns() As Windows.Forms.Screen
                Dim blnHit As Boolean
                ' A rectangle passes if it overlaps any attached screen even partly; with one
                ' 1920x1080 screen at the origin, a 400x300 rectangle at (2000,100) overlaps
                ' nothing and throws.
                If Me.blnCheckLocation Then
                    blnHit = False
                    scrns = Windows.Forms.Screen.AllScreens
                    Dim scr As Windows.Forms.Screen
                    For Each scr In scrns
                        If scr.Bounds.IntersectsWith(Value) Then
                            blnHit = True
                            Exit For
                        End If
                    Next
                    If blnHit Then
                        Me.rectBounds = Value
                    Else
                        Throw New ApplicationException(" 現在のディスプレイの範囲外です ")
                    End If
                End If

                ' Reached only when every enabled check passed; marks the value to be saved.
                Me.blnValueChanged = True
                Me.rectBounds = Value
            End Set
        End Property

        Public Property CheckLocation() As Boolean
            Get
                Return Me.blnCheckLocation
            End Get
            Set(ByVal Value As Boolean)
                Me.blnCheckLocation = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds the default rectangle from sizeDefault and either the stored default location or
        ''' a position centred on the primary screen.
        ''' </summary>
        Protected Function getDefaultBounds() As Rectangle
            Dim rectDefault As New Rectangle
            Dim pntDefault As Point
            rectDefault.Size = Me.sizeDefault
            If Me.blnDefaultCenter Then
                Dim scr As System.Windows.Forms.Screen = System.Windows.Forms.Screen.PrimaryScreen
                Dim screensize As Size = scr.Bounds.Size
                ' CInt rounds the halved difference half to even: a 1921-pixel-wide screen and an
                ' 800-pixel default give 560.5, which becomes 560; a default larger than the
                ' screen gives a negative offset.
                pntDefault = New Point _
                                        (CInt((screensize.Width - rectDefault.Size.Width) / 2) _
                                        , CInt((screensize.Height - rectDefault.Size.Height) / 2))
                rectDefault.Location = pntDefault
            Else
                rectDefault.Location = Me.pointDefaultLocation
            End If

            Return rectDefault
        End Function

        Public Property DefaultIsCenter() As Boolean
            Get
                Return Me.blnDefaultCenter
            End Get
            Set(ByVal Value As Boolean)
                Me.blnDefaultCenter = Value
            End Set
        End Property

        Public Property DefaultLocation() As Point
            Get
                Return Me.pointDefaultLocation
            End Get
            Set(ByVal Value As Point)
                Me.pointDefaultLocation = Value
                Me.blnDefaultCenter = False
            End Set
        End Property

        Public Property DefaultSize() As Size
            Get
                Return Me.sizeDefault
            End Get
            Set(ByVal Value As Size)
                Me.sizeDefault = Value
                Me.blnDefaultCenter = False
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored default location and size as they are, not the centred position that
        ''' getDefaultBounds computes when centring is on.
        ''' </summary>
        Public Property DefaultValue() As Rectangle
            Get
                Dim result As New Rectangle(pointDefaultLocation, sizeDefault)
                Return result
            End Get
            Set(ByVal Value As Rectangle)
                Me.pointDefaultLocation = Value.Location
                Me.sizeDefault = Value.Size
                Me.blnDefaultCenter = False
            End Set
        End Property

        Public Property MinimumSize() As Size
            Get
                Return Me.sizeMini
            End Get
            Set(ByVal Value As Size)
                Me.sizeMini = Value
                Me.blnCheckMinimumSize = True
            End Set
        End Property

        Public Property CheckMinimumSize() As Boolean
            Get
                Return Me.blnCheckMinimumSize
            End Get
            Set(ByVal Value As Boolean)
                Me.blnCheckMinimumSize = Value
            End Set
        End Property

        Public Property MaximumSize() As Size
            Get
                Return Me.sizeMax
            End Get
            Set(ByVal Value As Size)
                Me.sizeMax = Value
                Me.blnCheckMaximumSize = True
            End Set
        End Property

        Public Property CheckMaximumSize() As Boolean
            Get
                Return Me.blnCheckMaximumSize
            End Get
            Set(ByVal Value As Boolean)
                Me.blnCheckMaximumSize = Value
            End Set
        End Property
#End Region

    End Class
End Namespace
