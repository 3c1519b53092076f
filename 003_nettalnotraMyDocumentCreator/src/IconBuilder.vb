' Builds Windows icon files from a layered project on a background thread, one icon for every
' combination of color variations across the project's variation levels. Build starts the worker,
' which first validates the project with checkProject and stops with Done if any error was
' recorded. Otherwise it prepares the build folder and either renders one icon or walks every
' combination through BuildInLevel. For each combination, BuildIconWithLevel composites the
' matching layer resources in ZOrder order onto one canvas per enabled size, hands the canvases to
' MultiIconWriter and can write PNG copies. Canvases collected along the way are tiled into
' per-size introduction sheets after all icons are done, and progress, status text and completion
' are reported through events raised on the worker thread.
Option Explicit On

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Threading
Imports System.Drawing.Imaging
Imports net.talnotra.MyDocumentCreator.IconPlus

''' <summary>
''' Build, the worker thread and Cancel all share these fields, and Build resets them, so an
''' instance holds the state of one build at a time.
''' </summary>
Public Class IconBuilder

#Region " メンバー変数 "
    ''' <summary>
    ''' Raised at each of the three exits of executeBuild: after validation errors, after a failure
    ''' to create the folder, and after a finished build; Result holds the outcome when it fires.
    ''' </summary>
    Public Event Done()
    Public Event MessageChanged(ByVal text As String)
    ''' <summary>
    ''' value runs from 1 up to max; executeBuild shows how the maximum is derived.
    ''' </summary>
    Public Event ProgressChanged(ByVal value As Int32, ByVal max As Int32)

    ''' <summary>
    ''' Replaced by a new BuildResult at the start of every worker run, so a reference kept from an
    ''' earlier build still holds that build's errors.
    ''' </summary>
    Public Result As BuildResult = Nothing

    Private myProject As Project

    Private myThread As System.Threading.Thread = Nothing

    ''' <summary>
    ''' intProgressMax is the icon count plus one, and intProgress starts at 1, so the first report
    ''' appears before any icon is rendered.
    ''' </summary>
    Private intProgressMax As Int32
    Private intProgress As Int32
    ''' <summary>
    ''' Absolute build path that always ends with a directory separator, so output file names are
    ''' appended to it directly.
    ''' </summary>
    Private strBuildFolder As String
    ''' <summary>
    ''' Set by Cancel and cleared by Build; its only role is to keep Cancel from aborting the thread
    ''' twice.
    ''' </summary>
    Private blnCancel As Boolean = False

    ''' <summary>
    ''' Per-size lists of rendered canvases for the introduction sheets; a list stays Nothing until
    ''' its first bitmap arrives, and a Nothing list means no sheet is written.
    ''' </summary>
    Private colPixel16Images As ArrayList
    Private colPixel24Images As ArrayList
    Private colPixel32Images As ArrayList
    Private colPixel48Images As ArrayList
    Private colPixelVistaImages As ArrayList
#End Region

#Region " Build() "
    ''' <summary>
    ''' Returns as soon as the worker starts; the outcome arrives through Done and Result. Only a
    ''' reference to project is stored, so the worker reads the live object.
    ''' </summary>
    Sub Build(ByRef project As Project)
        Me.myProject = project
        ' 前のビルドの取り消しとイントロダクション用の画像を持ち越さない
        blnCancel = False
        ' Cleared so the sheets of this build contain only its own icons.
        colPixel16Images = Nothing
        colPixel24Images = Nothing
        colPixel32Images = Nothing
        colPixel48Images = Nothing
        colPixelVistaImages = Nothing
        ' A new thread is made for each build; Cancel aborts this one.
        myThread = New Threading.Thread(AddressOf executeBuild)
        myThread.Name = "IconBuild"
        myThread.Start()
    End Sub
#End Region

#Region " executeBuild() インスタンス側 "
    Private Sub executeBuild()
        ' アイコンをビルドする
        Result = New BuildResult        ' 結果オブジェクトのインスタンス生成
        ' checkProject only adds errors to Result. Rendering starts only when none were recorded,
        ' so the build code can rely on unique level keys, indexes and ZOrders.
        checkProject()
        If Result.Errors.Count > 0 Then
            ' エラーがあればイベントを発行
            Result.BuildError = True
            RaiseEvent Done()
        Else
            ' プログレス設定
            Dim max As Int32 = 1
            ' max becomes the icon count: the product of the variation counts of all levels. For
            ' example, levels with 3 and 2 variations give 6. With no levels the product stays 1,
            ' which matches the single icon of BuildSingleIcon; if the loop throws, 1 is used.
            Try
                ' バリエーション全体（層ごとにバリエーションの数を乗算）
                For Each vl As VariationLevel In Me.myProject.VariationLevels
                    max *= vl.ColorVariations.Count
                Next
            Catch ex As Exception
                max = 1
            End Try
            ' The extra step covers the initial report; each combination adds one more, so the bar
            ' reaches intProgressMax with the last icon.
            Me.intProgressMax = max + 1

            Me.intProgress = 1
            RaiseEvent ProgressChanged(Me.intProgress, Me.intProgressMax)
            RaiseEvent MessageChanged("アイコンをビルドしています...")

            ' ビルドフォルダーを削除してから、新しくフォルダーを作る
            Me.strBuildFolder = Me.myProject.RootFolder
            ' Example: RootFolder "C:\proj" with Version "2" gives "C:\proj\build2\" (区切り文字はその OS のもの).
            If Right(Me.strBuildFolder, 1) <> Path.DirectorySeparatorChar Then
                Me.strBuildFolder &= Path.DirectorySeparatorChar
            End If
            Me.strBuildFolder &= "build" & Me.myProject.Version & Path.DirectorySeparatorChar

            ' リビルドの場合はフォルダーをがらあきにしておく
            If Me.myProject.IsRebuild Then
                Try
                    ' Only files directly inside the folder are deleted. Any failure is ignored
                    ' and the build goes on, for example a missing folder on a first build or a
                    ' subfolder that makes the non-recursive Directory.Delete throw.
                    For Each strfile As String In Directory.GetFiles(Me.strBuildFolder)
                        File.Delete(strfile)
                    Next
                    Directory.Delete(Me.strBuildFolder)
                Catch ex As Exception
                End Try
            End If

            Try
                ' CreateDirectory succeeds when the folder already exists, so a build that is not
                ' a rebuild keeps earlier output, and any icon whose file is already there is
                ' skipped later.
                Directory.CreateDirectory(Me.strBuildFolder)
            Catch ex As Exception
                ' フォルダーを作れなければ、ビルドせずにエラーとして終える
                Result.AddError(Me.myProject, "ビルドフォルダーを作成できません(" & ex.Message & ")")
                Result.BuildError = True
                RaiseEvent Done()
                Exit Sub
            End Try

            ' バリエーションのレベルごとにキーをまとめる
            If Me.myProject.VariationLevels.Count = 0 Then
                ' With no levels only layers at level "0" can match, and the icon is named after
                ' the project alone.
                Me.BuildSingleIcon()
            Else
                Me.BuildIcons()
            End If

            ' The rendering methods set BuildError to False, so it is decided again here from the
            ' error list.
            If Me.Result.Errors.Count > 0 Then
                Result.BuildError = True
            Else
                ' max counts every combination, including icons skipped because their file already
                ' existed.
                RaiseEvent MessageChanged("ビルドを完了しました（" & max & "個）")
            End If

            RaiseEvent Done()
        End If
    End Sub
#End Region

#Region " checkProject() インスタンス側 "
    ' ビルドできるかどうか設定のチェック
    Private Sub checkProject()
        ' Every problem is recorded instead of stopping at the first one. Duplicates are found by
        ' comparing each item with every other item, so a duplicate pair yields one error for each
        ' of its members.
        RaiseEvent MessageChanged("プロジェクトをチェックしています...")
        ' バリエーションレベルのチェック
        Dim intLevelCount As Int32 = 0
        ' The status text counts the levels checked so far; the layer loop below appends its own
        ' counter to the final level count.
        For Each vl As VariationLevel In Me.myProject.VariationLevels
            intLevelCount += 1
            RaiseEvent MessageChanged("プロジェクトをチェックしています..." & intLevelCount)
            ' Level が重複していないかチェック
            For Each vl2 As VariationLevel In Me.myProject.VariationLevels
                If vl2 IsNot vl Then
                    If vl.Level = vl2.Level Then
                        Result.AddError(vl, "Level が他のバリエーションレベルと重複しています")
                    End If
                End If
            Next

            ' カラーバリエーションがあるかどうかをチェック。ないとバリエーションレベルの意味なし。
            If vl.ColorVariations.Count <= 0 Then
                Result.AddError(vl, "カラーバリエーションがありません")
            End If

            ' カラーバリエーションのチェック
            For Each cv As ColorVariation In vl.ColorVariations
                ' Index が重複していないかチェック
                For Each cv2 As ColorVariation In vl.ColorVariations
                    If cv2 IsNot cv Then
                        If (cv.Index = cv2.Index) Then
                            Result.AddError(cv, "Index が他のバリエーションレベルと重複しています")
                        End If
                    End If
                Next
                ' AdditionalName が空白ならエラー
                If cv.AdditionalName = "" Then
                    Result.AddError(cv, "AdditionalName が設定されていません")
                End If
            Next
        Next

        ' リソースの状態をチェック
        Dim intLayerCount As Int32 = 0
        For Each layer As Layer In Me.myProject.Layers
            intLayerCount += 1
            RaiseEvent MessageChanged("プロジェクトをチェックしています..." & intLevelCount & " - " & intLayerCount)
            ' ZOrder が重複していないかチェック
            For Each layer2 As Layer In Me.myProject.Layers
                If layer2 IsNot layer Then
                    If layer.ZOrder = layer2.ZOrder Then
                        Result.AddError(layer, "ZOrder が他のレイヤと重複しています")
                    End If
                End If
            Next

            ' リソースの存在チェック
            Dim blnDefaultLayer As Boolean = False
            ' Level "0" marks a layer drawn in every icon, so it needs exactly one resource and
            ' its resources are not tied to a variation index.
            If layer.VariationLevel = "0" Then
                blnDefaultLayer = True
                ' 層レベル 0 の場合は変数がなく必ず１つリソースが存在していないとならない
                If layer.LayerResources.Count = 0 Then
                    Result.AddError(layer, "リソースがありません。")
                ElseIf layer.LayerResources.Count > 1 Then
                    Result.AddError(layer, "常に表示されるレイヤに、複数のリソースが含まれています。")
                End If
            Else
                ' 上記以外の場合は、リソースがつくられないVariationIndexの可能性がある
                If layer.LayerResources.Count = 0 Then
                    Result.AddError(layer, "リソースがありません。")
                End If
            End If

            ' リソースの状態をチェック
            For Each lr As LayerResource In layer.LayerResources
                If Not blnDefaultLayer Then
                    ' Levelに応じた Index が存在しないならエラー
                    Dim layerlevel As String = layer.VariationLevel
                    Dim layerindex As String = lr.VariationIndex
                    Dim blnFindIndex As Boolean = False
                    For Each level As VariationLevel In Me.myProject.VariationLevels
                        If level.Level = layerlevel Then
                            For Each index As ColorVariation In level.ColorVariations
                                If index.Index = layerindex Then
                                    blnFindIndex = True
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    Next
                    ' 指定した Index がみつからない
                    If Not blnFindIndex Then
                        Result.AddError(lr, "バリエーションレベル: " & layerlevel & " - インデックス: " & layerindex & " は登録されていません")
                    End If

                    ' VariationIndex が重複していないかチェック
                    For Each lr2 As LayerResource In layer.LayerResources
                        If lr2 IsNot lr Then
                            If lr.VariationIndex = lr2.VariationIndex Then
                                Result.AddError(lr, "VariationIndex が他のリソースと重複しています")
                            End If
                        End If
                    Next
                End If

                ' 各イメージチェック
                checkImageResource(lr.ResizableImage)
                checkImageResource(lr.Pixel16Image)
                checkImageResource(lr.Pixel24Image)
                checkImageResource(lr.Pixel32Image)
                checkImageResource(lr.Pixel48Image)
                checkImageResource(lr.PixelVistaImage)
            Next
        Next
        ' A project with levels but no layers is also rejected.
        If intLayerCount = 0 Then
            Result.AddError(myProject, "レイヤが設定されていません")
        End If
    End Sub
#End Region

#Region " checkImageResource() インスタンス側 "
    ''' <summary>
    ''' FileName is looked up as given and then with RootFolder concatenated directly in front, the
    ''' same two lookups loadBitmap makes, so a file that passes here is also found when drawing.
    ''' Percent values are checked only when ColorChange is on, because GetColorMatrix reads them
    ''' only then. The conversions run only to see whether they throw, and their results are
    ''' discarded.
    ''' </summary>
    Private Sub checkImageResource(ByRef imgres As ImageResource)
        With imgres
            ' ファイルの存在チェック
            If .FileName <> "" _
              AndAlso Not File.Exists(.FileName) _
              AndAlso Not File.Exists(Me.myProject.RootFolder & .FileName) Then
                Result.AddError(imgres, "FileName で指定されたファイルが存在しません(" & .FileName & ")")
            End If

            ' 色変換のチェック
            If CBool(.ColorChange) Then
                Try
                    Dim a As Int32 = CInt(.AlphaPercent)
                Catch ex As Exception
                    Result.AddError(imgres, "AlphaPercent が適切な値ではありません")
                End Try
                Try
                    Dim r As Int32 = CInt(.RedPercent)
                Catch ex As Exception
                    Result.AddError(imgres, "RedPercent が適切な値ではありません")
                End Try
                Try
                    Dim g As Int32 = CInt(.GreenPercent)
                Catch ex As Exception
                    Result.AddError(imgres, "GreenPercent が適切な値ではありません")
                End Try
                Try
                    Dim b As Int32 = CInt(.BluePercent)
                Catch ex As Exception
                    Result.AddError(imgres, "BluePercent が適切な値ではありません")
                End Try
            End If
        End With
    End Sub
#End Region

#Region " Cancel() "
    Sub Cancel()
        If Not blnCancel Then
            ' myThread is Nothing only before the first Build; calling Abort on a thread that has
            ' already finished has no effect.
            If Not Me.myThread Is Nothing Then
                Try
                    ' Thread.Abort raises ThreadAbortException in the worker. The catch blocks
                    ' there rethrow it, so Done is not raised after a cancel. Later calls do
                    ' nothing until the next Build.
                    Me.myThread.Abort()
                Catch ex As Exception
                End Try
            End If
        End If
        blnCancel = True
    End Sub
#End Region

#Region " BuildSingleIcon() インスタンス側 "
    ''' <summary>
    ''' Renders one icon from an empty selection, so only level "0" layers are drawn, and then
    ''' writes the introduction sheets.
    ''' </summary>
    Private Sub BuildSingleIcon()
        ' ビルドする（アイコンは１つ）
        Me.BuildIconWithLevel(New Hashtable())

        ' メモリ開放
        GC.Collect()

        ' Sheets are saved after rendering because addIntroduction fills the lists inside
        ' BuildIconWithLevel.
        Me.SaveIntroduction()

        ' エラーなし
        Result.BuildError = False
    End Sub
#End Region

#Region " BuildIcons() インスタンス側 "
    ''' <summary>
    ''' Enumerates every combination, starting at level position 0 with an empty selection, and then
    ''' writes the sheets from all the collected canvases.
    ''' </summary>
    Private Sub BuildIcons()
        ' ビルドする（複数のアイコンを生成）
        Me.BuildInLevel(0, New Hashtable())
        Me.SaveIntroduction()
        ' エラーなし
        Result.BuildError = False
    End Sub
#End Region

#Region " BuildInLevel() インスタンス側 "
    ''' <summary>
    ''' Recursive walk over the levels in list order. At depth level it assigns each Index of that
    ''' level to the level's key in the shared table and recurses, so the last level varies fastest.
    ''' Example: levels A {1,2} and B {x,y} yield A=1,B=x; A=1,B=y; A=2,B=x; A=2,B=y.
    ''' </summary>
    Private Sub BuildInLevel(ByVal level As Int32, ByVal levelindexs As Hashtable)
        If level = Me.myProject.VariationLevels.Count Then
            ' 最下層
            ' アイコンを生成
            Me.BuildIconWithLevel(levelindexs)
            ' Collected after each icon to release that combination's canvases and loaded source
            ' bitmaps.
            GC.Collect()
        Else
            Dim vl As VariationLevel = CType(Me.myProject.VariationLevels.Item(level), VariationLevel)
            For Each cv As ColorVariation In vl.ColorVariations
                ' The table is shared by the whole recursion. The previous choice for this level
                ' is removed because Hashtable.Add throws on an existing key. Entries left by
                ' deeper levels from the previous branch are overwritten before they are read.
                If levelindexs.ContainsKey(vl.Level) Then
                    levelindexs.Remove(vl.Level)
                End If
                levelindexs.Add(vl.Level, cv.Index)
                Me.BuildInLevel(level + 1, levelindexs)
            Next
        End If
    End Sub
#End Region

#Region " BuildIconWithLevel() インスタンス側 "
    ''' <summary>
    ''' Renders one icon for a selection that maps level keys to indexes: it builds the file names,
    ''' skips the combination if its .ico exists, composites the layers per enabled size, writes the
    ''' icon and optional PNGs, and queues canvases for the sheets.
    ''' </summary>
    Private Sub BuildIconWithLevel(ByVal levelindexs As Hashtable)
        ' パスを作成する
        intProgress += 1
        RaiseEvent ProgressChanged(Me.intProgress, Me.intProgressMax)
        RaiseEvent MessageChanged("アイコンをビルドしています... " & Me.intProgress - 1 & "/" & Me.intProgressMax - 1)
        Dim strName As String
        Dim strIconFile As String

        ' Name parts are ordered by level key. Front parts come before the project name, each
        ' followed by a space, and end parts come after it, each preceded by one. Example: level 1
        ' front "Blue", level 2 end "Large" and project "Folder" give "Blue Folder Large".
        Dim SortedListFront As New SortedList()
        Dim SortedListEnd As New SortedList()
        For Each de As DictionaryEntry In levelindexs
            For Each vl As VariationLevel In Me.myProject.VariationLevels
                If vl.Level = de.Key Then
                    For Each cv As ColorVariation In vl.ColorVariations
                        If cv.Index = de.Value Then
                            If CBool(cv.AdditionFront) Then
                                SortedListFront.Add(vl.Level, cv.AdditionalName)
                            Else
                                SortedListEnd.Add(vl.Level, cv.AdditionalName)
                            End If
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
        Next
        For Each Dentry As DictionaryEntry In SortedListFront
            strName &= Dentry.Value & " "
        Next
        strName &= Me.myProject.Name
        For Each Dentry As DictionaryEntry In SortedListEnd
            strName &= " " & Dentry.Value
        Next
        ' Every output of this combination shares this prefix and differs only by suffix.
        strName = Me.strBuildFolder & strName

        strIconFile = strName & ".ico"

        Dim strImageColor64 As String = strName & " 64Pixel.png"
        Dim strImageColor128 As String = strName & " 128Pixel.png"
        Dim strImageFile16 As String = strName & " 16Pixel.png"
        Dim strImageFile24 As String = strName & " 24Pixel.png"
        Dim strImageFile32 As String = strName & " 32Pixel.png"
        Dim strImageFile48 As String = strName & " 48Pixel.png"
        Dim strImageFileVista As String = strName & " 256Pixel.png"

        Dim strImageIcon16Col256 As String = strName & " 16Pixel 256Color.png"
        Dim strImageIcon24Col256 As String = strName & " 24Pixel 256Color.png"
        Dim strImageIcon32Col256 As String = strName & " 32Pixel 256Color.png"
        Dim strImageIcon48Col256 As String = strName & " 48Pixel 256Color.png"

        ' アイコンファイルが存在していないかを調べる
        If File.Exists(strIconFile) Then
            ' Nothing else is written for an existing icon, neither PNGs nor introduction entries;
            ' only a rebuild, which empties the folder first, regenerates it.
            Exit Sub
        End If

        ' レイヤを ZOrder 順に並べる
        Dim SortedListLayers As New SortedList(New ZOrderComparer())
        ' ZOrderComparer orders the layers back to front, numeric ZOrders ascending first and then
        ' the others by text. Add throws if two ZOrders compare equal, and checkProject's
        ' duplicate check rejects identical values beforehand.
        For Each Layer1 As Layer In Me.myProject.Layers
            SortedListLayers.Add(Layer1.ZOrder, Layer1)
        Next

        ' 描画先の画像を準備
        Dim Pixel16Bitmap As Bitmap = Nothing
        Dim Pixel24Bitmap As Bitmap = Nothing
        Dim Pixel32Bitmap As Bitmap = Nothing
        Dim Pixel48Bitmap As Bitmap = Nothing
        Dim PixelVistaBitmap As Bitmap = Nothing
        Dim Pixel64Bitmap As Bitmap = Nothing
        Dim Pixel128Bitmap As Bitmap = Nothing
        If Me.myProject.Pixel16 Then
            Pixel16Bitmap = New Bitmap(16, 16)
        End If
        If Me.myProject.Pixel24 Then
            Pixel24Bitmap = New Bitmap(24, 24)
        End If
        If Me.myProject.Pixel32 Then
            Pixel32Bitmap = New Bitmap(32, 32)
        End If
        If Me.myProject.Pixel48 Then
            Pixel48Bitmap = New Bitmap(48, 48)
        End If
        If Me.myProject.PixelVista Then
            PixelVistaBitmap = New Bitmap(256, 256)
        End If
        If Me.myProject.PngPixel64 Then
            Pixel64Bitmap = New Bitmap(64, 64)
        End If
        If Me.myProject.PngPixel128 Then
            Pixel128Bitmap = New Bitmap(128, 128)
        End If

        ' 使用する画像を選び出す
        For Each layerEntry As DictionaryEntry In SortedListLayers
            Dim Layer1 As Layer = CType(layerEntry.Value, Layer)
            For Each layerres As LayerResource In Layer1.LayerResources
                ' Level "0" layers are always drawn. Other layers draw only the resource whose
                ' VariationIndex is the index chosen for their level, and draw nothing when their
                ' level is absent from the selection, as in a single-icon build.
                If Layer1.VariationLevel = "0" OrElse (levelindexs.ContainsKey(Layer1.VariationLevel) AndAlso levelindexs.Item(Layer1.VariationLevel) = layerres.VariationIndex) Then
                    ' リサイズできる画像
                    Dim res As Bitmap = Me.loadBitmap(layerres.ResizableImage)
                    ' 色変換マトリックス
                    Dim colorchange As Boolean = False
                    Dim colormatrix As ColorMatrix
                    ' The resizable image and its matrix are computed once per resource and reused
                    ' as the fallback for every size that has no image of its own.
                    Me.GetColorMatrix(layerres.ResizableImage, colorchange, colormatrix)

                    ' 16x16 Pixel を追加
                    If Me.myProject.Pixel16 Then
                        Me.drawForPixel(Pixel16Bitmap, layerres.Pixel16Image, res, colorchange, colormatrix)
                    End If

                    ' 24x24 Pixel を追加
                    If Me.myProject.Pixel24 Then
                        Me.drawForPixel(Pixel24Bitmap, layerres.Pixel24Image, res, colorchange, colormatrix)
                    End If

                    ' 32x32 Pixel を追加
                    If Me.myProject.Pixel32 Then
                        Me.drawForPixel(Pixel32Bitmap, layerres.Pixel32Image, res, colorchange, colormatrix)
                    End If

                    ' 48x48 Pixel を追加
                    If Me.myProject.Pixel48 Then
                        Me.drawForPixel(Pixel48Bitmap, layerres.Pixel48Image, res, colorchange, colormatrix)
                    End If

                    ' Vista 256x256
                    If Me.myProject.PixelVista Then
                        Me.drawForPixel(PixelVistaBitmap, layerres.PixelVistaImage, res, colorchange, colormatrix)
                    End If

                    ' 64x64 Pixel を追加
                    If Me.myProject.PngPixel64 Then
                        ' The 64 and 128 pixel PNGs have no per-size image slot, so they are
                        ' always scaled from the resizable image.
                        Me.drawForPixel(Pixel64Bitmap, Nothing, res, colorchange, colormatrix)
                    End If

                    ' 128x128 Pixel を追加
                    If Me.myProject.PngPixel128 Then
                        Me.drawForPixel(Pixel128Bitmap, Nothing, res, colorchange, colormatrix)
                    End If

                End If
            Next
        Next

        ' マルチアイコン変換クラスのインスタンス 
        Dim multiIconWriter As New MultiIconWriter()
        multiIconWriter.FineThumbnail = Me.myProject.FineThumbnail

        ' 256 Color
        If Me.myProject.Color256 Then
            ' With Color256, each enabled classic size also gets a reduced-color entry, added
            ' ahead of the full-alpha entries below; the converted bitmap, not the canvas, is
            ' added and optionally saved.
            Dim dc As New DecreaseColor()
            Dim tobitmap As Bitmap
            ' 16x16 Pixel を 256 Color へ変換しマルチアイコンBitmapに追加
            If Me.myProject.Pixel16 Then
                tobitmap = dc.ToColor256(Pixel16Bitmap)
                multiIconWriter.Add(tobitmap, MultiIconWriter.ICONTYPE.Col_256)
                If Me.myProject.PngIcon Then tobitmap.Save(strImageIcon16Col256)
            End If
            ' 24x24 Pixel を 256 Color へ変換しマルチアイコンBitmapに追加
            If Me.myProject.Pixel24 Then
                tobitmap = dc.ToColor256(Pixel24Bitmap)
                multiIconWriter.Add(tobitmap, MultiIconWriter.ICONTYPE.Col_256)
                If Me.myProject.PngIcon Then tobitmap.Save(strImageIcon24Col256)
            End If
            ' 32x32 Pixel を 256 Color へ変換しマルチアイコンBitmapに追加
            If Me.myProject.Pixel32 Then
                tobitmap = dc.ToColor256(Pixel32Bitmap)
                multiIconWriter.Add(tobitmap, MultiIconWriter.ICONTYPE.Col_256)
                If Me.myProject.PngIcon Then tobitmap.Save(strImageIcon32Col256)
            End If
            ' 48x48 Pixel を 256 Color へ変換しマルチアイコンBitmapに追加
            If Me.myProject.Pixel48 Then
                tobitmap = dc.ToColor256(Pixel48Bitmap)
                multiIconWriter.Add(tobitmap, MultiIconWriter.ICONTYPE.Col_256)
                If Me.myProject.PngIcon Then tobitmap.Save(strImageIcon48Col256)
            End If
        End If

        ' 16x16 Pixel を追加
        If Me.myProject.Pixel16 Then
            multiIconWriter.Add(Pixel16Bitmap, MultiIconWriter.ICONTYPE.Col_ALPHA)
        End If
        ' 24x24 Pixel を追加
        If Me.myProject.Pixel24 Then
            multiIconWriter.Add(Pixel24Bitmap, MultiIconWriter.ICONTYPE.Col_ALPHA)
        End If
        ' 32x32 Pixel を追加
        If Me.myProject.Pixel32 Then
            multiIconWriter.Add(Pixel32Bitmap, MultiIconWriter.ICONTYPE.Col_ALPHA)
        End If
        ' 48x48 Pixel を追加
        If Me.myProject.Pixel48 Then
            multiIconWriter.Add(Pixel48Bitmap, MultiIconWriter.ICONTYPE.Col_ALPHA)
        End If
        ' With VistaPng the 256 pixel canvas goes through VistaPngResource instead of being added
        ' as an alpha entry; without PixelVista neither happens.
        If Me.myProject.VistaPng Then
            ' Vista png
            If Me.myProject.PixelVista Then
                multiIconWriter.VistaPngResource = PixelVistaBitmap
            End If
        Else
            ' 256x256 Pixel を追加
            If Me.myProject.PixelVista Then
                multiIconWriter.Add(PixelVistaBitmap, MultiIconWriter.ICONTYPE.Col_ALPHA)
            End If
        End If

        ' アイコンの生成
        multiIconWriter.Save(strIconFile)

        ' イントロダクション用の画像を準備
        If Me.myProject.PngIntroduction Then
            ' The canvas objects themselves are queued. The lists keep them alive until
            ' SaveIntroduction, so the GC.Collect after each icon cannot free them.
            If Me.myProject.Pixel16 Then
                Me.addIntroduction(Pixel16Bitmap)
            End If
            If Me.myProject.Pixel24 Then
                Me.addIntroduction(Pixel24Bitmap)
            End If
            If Me.myProject.Pixel32 Then
                Me.addIntroduction(Pixel32Bitmap)
            End If
            If Me.myProject.Pixel48 Then
                Me.addIntroduction(Pixel48Bitmap)
            End If
            If Me.myProject.PixelVista Then
                Me.addIntroduction(PixelVistaBitmap)
            End If
        End If

        ' PNG ファイルの生成

        If Me.myProject.PngPixel64 Then
            Pixel64Bitmap.Save(strImageColor64)
        End If

        If Me.myProject.PngPixel128 Then
            Pixel128Bitmap.Save(strImageColor128)
        End If

        If Me.myProject.PngIcon Then
            ' 16x16 Pixel を追加
            If Me.myProject.Pixel16 Then
                Pixel16Bitmap.Save(strImageFile16)
            End If
            ' 24x24 Pixel を追加
            If Me.myProject.Pixel24 Then
                Pixel24Bitmap.Save(strImageFile24)
            End If
            ' 32x32 Pixel を追加
            If Me.myProject.Pixel32 Then
                Pixel32Bitmap.Save(strImageFile32)
            End If
            ' 48x48 Pixel を追加
            If Me.myProject.Pixel48 Then
                Pixel48Bitmap.Save(strImageFile48)
            End If
            ' 256x256 Pixel を追加
            If Me.myProject.PixelVista Then
                PixelVistaBitmap.Save(strImageFileVista)
            End If
        End If
    End Sub

    ' Image アイコンに描画
    Private Sub drawForPixel(ByRef Canvas As Bitmap, ByRef imgres As ImageResource, ByRef resizablebitmap As Bitmap, ByVal colorChange As Boolean, ByRef colormatrix As ColorMatrix)
        ' Draws one layer resource onto Canvas. If a per-size image loads, it is drawn unscaled:
        ' only its top-left square of the canvas size is copied 1:1, using that image's own
        ' matrix. Otherwise the whole resizable bitmap is scaled onto the canvas with the caller's
        ' matrix. If neither exists, the layer adds nothing at this size.
        Dim bmp As Bitmap = Me.loadBitmap(imgres)

        Dim g As Graphics = Graphics.FromImage(Canvas)
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear

        ' Canvases are square, so the width serves as both dimensions.
        Dim pixelsize As Int32 = Canvas.Width

        If bmp IsNot Nothing Then
            Dim blnColorChange As Boolean = False
            Dim colorattribute As ColorMatrix
            GetColorMatrix(imgres, blnColorChange, colorattribute)

            Dim img_attr As New ImageAttributes()
            ' ImageAttributes without a matrix draws the image unchanged.
            If blnColorChange Then img_attr.SetColorMatrix(colorattribute)
            g.DrawImage(bmp, New Rectangle(0, 0, pixelsize, pixelsize), 0, 0, pixelsize, pixelsize, GraphicsUnit.Pixel, img_attr)
        Else
            If resizablebitmap IsNot Nothing Then
                Dim img_attr As New ImageAttributes()
                If colorChange Then img_attr.SetColorMatrix(colormatrix)
                g.DrawImage(resizablebitmap, New Rectangle(0, 0, pixelsize, pixelsize), 0, 0, resizablebitmap.Width, resizablebitmap.Height, GraphicsUnit.Pixel, img_attr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tries FileName as given, then RootFolder and FileName concatenated. Returns Nothing when res
    ''' is Nothing or neither file exists, which drawForPixel treats as no image.
    ''' </summary>
    Private Function loadBitmap(ByVal res As ImageResource) As Bitmap
        Dim bmp As Bitmap = Nothing
        If res IsNot Nothing Then
            If File.Exists(res.FileName) Then
                bmp = New Bitmap(res.FileName)
            ElseIf File.Exists(Me.myProject.RootFolder & res.FileName) Then
                bmp = New Bitmap(Me.myProject.RootFolder & res.FileName)
            End If
        End If
        Return bmp
    End Function

    ''' <summary>
    ''' Builds a 5x5 matrix that scales each channel. ColorChange takes precedence: each percent
    ''' divided by 100 scales its channel, so RedPercent 50 halves red and AlphaPercent 100 keeps
    ''' opacity. SimpleColorChange scales R, G and B by the target color over 255 and keeps alpha,
    ''' so white takes the target color and black stays black. Otherwise the identity matrix is
    ''' returned, and callers skip it because colorchange is False.
    ''' </summary>
    Private Sub GetColorMatrix(ByRef imgres As ImageResource, ByRef colorchange As Boolean, ByRef colormatrix As ColorMatrix)
        Dim blnSimpleColorChange As Boolean = CBool(imgres.SimpleColorChange)
        Dim blnColorChange As Boolean = CBool(imgres.ColorChange)

        Dim ptsArray As Single()()
        ptsArray = New Single()() _
        { _
            New Single() {1, 0, 0, 0, 0}, _
            New Single() {0, 1, 0, 0, 0}, _
            New Single() {0, 0, 1, 0, 0}, _
            New Single() {0, 0, 0, 1, 0}, _
            New Single() {0, 0, 0, 0, 1}}

        colorchange = False

        If blnColorChange Then
            ptsArray(0)(0) = CSng(imgres.RedPercent) / 100
            ptsArray(1)(1) = CSng(imgres.GreenPercent) / 100
            ptsArray(2)(2) = CSng(imgres.BluePercent) / 100
            ptsArray(3)(3) = CSng(imgres.AlphaPercent) / 100
            colorchange = True
        ElseIf blnSimpleColorChange Then
            Dim tocolor As Color = imgres.GetToColor()
            ' In VB, / is floating-point division, so a component of 128 gives about 0.502, not 0.
            ptsArray(0)(0) = CSng(tocolor.R / 255)
            ptsArray(1)(1) = CSng(tocolor.G / 255)
            ptsArray(2)(2) = CSng(tocolor.B / 255)
            colorchange = True
        End If

        colormatrix = New ColorMatrix(ptsArray)
    End Sub

    ' スナップショット用
    Private Sub addIntroduction(ByRef image As Bitmap)
        ' Bitmaps are grouped by width, and each list is created on first use. Widths 64 and 128
        ' are never passed here.
        Select Case image.Size.Width
            Case 16
                If colPixel16Images Is Nothing Then
                    colPixel16Images = New ArrayList()
                End If
                colPixel16Images.Add(image)
            Case 24
                If colPixel24Images Is Nothing Then
                    colPixel24Images = New ArrayList()
                End If
                colPixel24Images.Add(image)
            Case 32
                If colPixel32Images Is Nothing Then
                    colPixel32Images = New ArrayList()
                End If
                colPixel32Images.Add(image)
            Case 48
                If colPixel48Images Is Nothing Then
                    colPixel48Images = New ArrayList()
                End If
                colPixel48Images.Add(image)
            Case 256
                If colPixelVistaImages Is Nothing Then
                    colPixelVistaImages = New ArrayList()
                End If
                colPixelVistaImages.Add(image)
        End Select
    End Sub

    ' スナップショット保存
    Private Sub SaveIntroduction()
        ' Each sheet is at most 550 pixels wide: 34 icons per row at 16, 22 at 24, 17 at 32, 11 at
        ' 48 and 2 at 256.
        SaveIntroductionImage(Me.strBuildFolder & "Introduction Pixel16.png", 550, 16, colPixel16Images)
        SaveIntroductionImage(Me.strBuildFolder & "Introduction Pixel24.png", 550, 24, colPixel24Images)
        SaveIntroductionImage(Me.strBuildFolder & "Introduction Pixel32.png", 550, 32, colPixel32Images)
        SaveIntroductionImage(Me.strBuildFolder & "Introduction Pixel48.png", 550, 48, colPixel48Images)
        SaveIntroductionImage(Me.strBuildFolder & "Introduction PixelVista.png", 550, 256, colPixelVistaImages)
    End Sub

    ' 連結、保存
    Private Sub SaveIntroductionImage(ByVal filename As String, ByVal width As Int32, ByVal iconwidth As Int32, ByRef icons As ArrayList)
        ' No queued icons of this size means no file is written, so a sheet from an earlier build
        ' stays in place unless the folder was emptied.
        If icons Is Nothing Then
            Exit Sub
        End If
        ' Imageの横に入る数
        Dim horcount As Int32 = width \ iconwidth
        ' Image の縦の数
        Dim vercount As Int32 = icons.Count \ horcount
        ' 割り切れない場合行を１つ追加
        If icons.Count Mod horcount <> 0 Then
            ' Example: 40 icons of 16 pixels give 34 per row; 40 \ 34 is 1, and the remainder of 6
            ' adds a second row, so the sheet is 544x32.
            vercount += 1
        End If

        ' width must be at least iconwidth, otherwise horcount is 0 and the integer division above
        ' throws; every caller passes 550.
        Dim introBmp As Bitmap = New Bitmap(horcount * iconwidth, vercount * iconwidth)
        Dim introG As Graphics = Graphics.FromImage(introBmp)
        introG.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        ' 配置処理
        Dim intIconIndex As Int32 = 0
        For h As Int32 = 0 To vercount - 1
            For w As Int32 = 0 To horcount - 1
                ' Exit For leaves only the row loop; the remaining rows then exit at once, so the
                ' rest of the last row stays transparent.
                If icons.Count <= intIconIndex Then
                    Exit For
                End If
                ' Drawn at native size, because each cell equals the icon width.
                introG.DrawImage(DirectCast(icons(intIconIndex), Bitmap), New Point(w * iconwidth, h * iconwidth))
                intIconIndex += 1
            Next
        Next
        introBmp.Save(filename)
    End Sub
#End Region

#Region " ZOrderComparer クラス "
    Private Class ZOrderComparer
        Implements IComparer
        ''' <summary>
        ''' Orders keys numerically when both convert to Decimal, puts numeric keys before
        ''' non-numeric ones, and compares the rest as strings. Example: "10", "2" and "top" sort as
        ''' 2, 10, top, whereas plain string order would put 10 before 2. Any other exception yields
        ''' 0, which treats the keys as equal.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Int32 Implements IComparer.Compare
            Try
                ' 数値として比較
                Dim xdec As Decimal
                Dim ydec As Decimal
                Dim bx As Boolean
                Dim by As Boolean
                ' bx and by start False and are set only when the conversion succeeds, so a failed
                ' CDec marks that key as non-numeric.
                Try
                    xdec = CDec(x)
                    bx = True
                Catch ex As Exception
                End Try
                Try
                    ydec = CDec(y)
                    by = True
                Catch ex As Exception
                End Try

                If bx AndAlso by Then
                    Return xdec.CompareTo(ydec)
                ElseIf bx Then
                    Return -1
                ElseIf by Then
                    Return +1
                Else
                    ' String.CompareTo uses the current culture's comparison rules.
                    Return x.ToString.CompareTo(y.ToString)
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Function
    End Class

#End Region

End Class
