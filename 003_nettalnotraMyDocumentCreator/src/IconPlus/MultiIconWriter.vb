' Builds a Windows .ico file from one or more bitmaps or icons, with an optional PNG image stored
' as the last entry. Each Add call converts a bitmap into an in-memory ICONDATA grid of palette
' indexes, packed colours or ARGB values, plus transparency flags, and queues it in colIcon. Save
' then turns each queued ICONDATA into a directory entry and a block of header, palette, XOR bytes
' and AND-mask bytes. It lays out offsets for all entries, including the PNG entry and any
' FineThumbnail gaps, and writes everything with the Visual Basic file functions. Callers are
' expected to add images and set the properties before calling Save.
Imports System.Runtime.InteropServices

'----------------------------------------
'MultiIconWriter
'----------------------------------------
Namespace IconPlus
Public Class MultiIconWriter

    'ウィンドウズヘッダー構造体宣言
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BITMAPINFOHEADER
        ''' <summary>
        ''' Nine Integer and two Short fields, so Len gives 40 bytes and FilePut writes the fields
        ''' in declaration order; one is written at the start of each bitmap image block.
        ''' </summary>
        Public biSize As Integer
        Public biWidth As Integer
        Public biHeight As Integer
        Public biPlanes As Short
        Public biBitCount As Short
        Public biCompression As Integer
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Structure


    'アイコンヘッダー構造体宣言
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ICONDIR
        ''' <summary>
        ''' Six bytes on disk; Save sets idType to 1 and idCount to the number of directory entries,
        ''' PNG included.
        ''' </summary>
        Public idReserved As Short
        Public idType As Short
        Public idCount As Short
    End Structure


    'アイコンデータ構造体宣言
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ICONDIRENTRY 'アイコンの数だけ存在する
        ''' <summary>
        ''' Sixteen bytes on disk, one per image; dwImageOffset is a 0-based byte position in the
        ''' file that Save fills in after all sizes are known.
        ''' </summary>
        Public bWidth As Byte
        Public bHeight As Byte
        Public bColorCount As Byte
        Public bReserved As Byte
        Public wPlanes As Short
        Public wBitCount As Short
        Public dwBytesInRes As Integer
        Public dwImageOffset As Integer
    End Structure


    '色構造体宣言
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RGBDATA
        ''' <summary>
        ''' Stored in blue, green, red order with a fourth byte, 4 bytes per palette entry on disk;
        ''' the code never sets n, so it is written as 0.
        ''' </summary>
        Public B As Byte
        Public G As Byte
        Public R As Byte
        Public n As Byte
    End Structure

    'セーブデータ構造体宣言
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SaveData
        ''' <summary>
        ''' One per bitmap image, built by ConvertICONDATAtoSaveData: DXor holds the bottom-up
        ''' colour rows, DAnd the mask rows, Pal is set only for depths of 8 or less, and cc is how
        ''' many palette entries Save writes.
        ''' </summary>
        Public DXor() As Byte
        Public DAnd() As Byte

        Public BmpInfoH As BITMAPINFOHEADER
        Public Pal() As RGBDATA
        Public cc As Integer
    End Structure

    ''' <summary>
    ''' NewIcon maps these in order to depths 1, 4, 8, 24 and 32 bits; the first three use a
    ''' palette.
    ''' </summary>
    Public Enum ICONTYPE
        Col_2
        Col_16
        Col_256
        Col_FULL
        Col_ALPHA
    End Enum

    ''' <summary>
    ''' Normal is 0 and Trans is 1, and the mask packing multiplies these values directly, so each
    ''' Trans pixel becomes a set bit.
    ''' </summary>
    Public Enum ICONCOLORTYPE
        Normal
        Trans
    End Enum


    '------------------------------------------------------------
    '色構造体
    '------------------------------------------------------------
    Public Structure ICONCOLOR
        ''' <summary>
        ''' Its meaning depends on the icon type: a palette index for 2, 16 and 256 colours, R in
        ''' the low byte, then G, then B for full colour, and a Color.ToArgb value for alpha.
        ''' </summary>
        Public Color As Integer
        Public clType As ICONCOLORTYPE
    End Structure


    '------------------------------------------------------------
    'アイコン構造体
    '------------------------------------------------------------
    Public Structure ICONDATA
        ''' <summary>
        ''' Indexed as (x, y) with y 0 as the top row; NewIcon pads the x range to a multiple of 8,
        ''' so the extra columns stay 0 and Normal.
        ''' </summary>
        Public Data(,) As ICONCOLOR
        Public Pal() As RGBDATA

        Public Width As Integer         'アイコンの幅
        Public Height As Integer        'アイコンの高さ

        Public ColorType As ICONTYPE
        Public ColorDepth As Integer
    End Structure

    ''' <summary>
    ''' Holds the ICONDATA values queued by Add; Save reads it but does not clear it.
    ''' </summary>
    Private colIcon As ArrayList = New ArrayList()

    ''' <summary>
    ''' These three lists are recreated on every Save; colIconEntry and colIconData are filled in
    ''' the same order, image by image.
    ''' </summary>
    Private colIconEntry As ArrayList
    Private colIconData As ArrayList
    Private colIconEntrySave As ArrayList
    ''' <summary>
    ''' When set, Save writes this image PNG-encoded as the last entry; vistaPngBuffer holds the
    ''' bytes encoded by CreateVistaPngSaveData.
    ''' </summary>
    Private vistaPngImage As Bitmap
    Private vistaPngBuffer() As Byte

    ''' <summary>
    ''' Defaults to True, which makes Save leave 17 extra bytes after the directory and after each
    ''' image.
    ''' </summary>
    Private blnFineThumbnail As Boolean = True


    '------------------------------------------------------------
    '新規作成
    '------------------------------------------------------------
    Private Function NewIcon(ByVal ColorType As ICONTYPE, ByVal Width As Integer, ByVal Height As Integer, ByRef Ico As ICONDATA) As Boolean
        '幅、高さ変則時は失敗
        If Width <= 0 Or Height <= 0 Then

        ElseIf ColorType < 0 Or ColorType > 4 Then

        Else
            'メモリー確保（8 ピクセルずつ詰めるとき右端を越えて読めるよう、幅は 8 の倍数に切り上げる）
            ReDim Ico.Data(((Width + 7) \ 8) * 8 - 1, Height - 1)
            ' Reached only for a positive width and height and a type from 0 to 4; otherwise no
            ' branch runs, Ico is left unchanged and the function returns the default False.
            Ico.Width = Width
            Ico.Height = Height
            Ico.ColorType = ColorType


            Select Case ColorType
                Case ICONTYPE.Col_2
                    Ico.ColorDepth = 1
                Case ICONTYPE.Col_16
                    Ico.ColorDepth = 4
                Case ICONTYPE.Col_256
                    Ico.ColorDepth = 8
                Case ICONTYPE.Col_FULL
                    Ico.ColorDepth = 24
                Case ICONTYPE.Col_ALPHA
                    Ico.ColorDepth = 32
            End Select

            '色数が256以下の場合、パレットサイズを変更
            If Ico.ColorDepth <= 8 Then
                ' Gives 2, 16 or 256 entries; 24 and 32 bit icons get a single entry that is never
                ' written.
                ReDim Ico.Pal(2 ^ Ico.ColorDepth - 1)
            Else
                ReDim Ico.Pal(0)
            End If

            'パレット初期化
            DefaultPalette(Ico)

            Return True

        End If

    End Function

    '------------------------------------------------------------
    'DefaultPalette
    '
    '機能：カラーの初期化
    '入力：カラー数
    '------------------------------------------------------------
    Private Function DefaultPalette(ByRef Ico As ICONDATA) As Boolean
        ' Index 0 of a 2-colour palette stays black from ReDim and index 1 becomes white; for 256
        ' colours only the first 16 entries are set and the rest stay black. Add overwrites the
        ' indexes it uses.
        Select Case Ico.ColorDepth

            Case 1
                Ico.Pal(1).R = &HFF
                Ico.Pal(1).G = &HFF
                Ico.Pal(1).B = &HFF

            Case 4, 8
                '黒
                Ico.Pal(0).R = &H0
                Ico.Pal(0).G = &H0
                Ico.Pal(0).B = &H0

                '暗い赤
                Ico.Pal(1).R = &H80
                Ico.Pal(1).G = &H0
                Ico.Pal(1).B = &H0

                '暗い緑
                Ico.Pal(2).R = &H0
                Ico.Pal(2).G = &H80
                Ico.Pal(2).B = &H0

                '暗い黄色
                Ico.Pal(3).R = &H80
                Ico.Pal(3).G = &H80
                Ico.Pal(3).B = &H0

                '暗い青
                Ico.Pal(4).R = &H0
                Ico.Pal(4).G = &H0
                Ico.Pal(4).B = &H80

                '暗い紫
                Ico.Pal(5).R = &H80
                Ico.Pal(5).G = &H0
                Ico.Pal(5).B = &H80

                '暗い水色
                Ico.Pal(6).R = &H0
                Ico.Pal(6).G = &H80
                Ico.Pal(6).B = &H80

                '暗い白
                Ico.Pal(7).R = &HC0
                Ico.Pal(7).G = &HC0
                Ico.Pal(7).B = &HC0

                '暗い灰色 
                Ico.Pal(8).R = &H80
                Ico.Pal(8).G = &H80
                Ico.Pal(8).B = &H80

                '赤
                Ico.Pal(9).R = &HFF
                Ico.Pal(9).G = &H0
                Ico.Pal(9).B = &H0

                '緑
                Ico.Pal(10).R = &H0
                Ico.Pal(10).G = &HFF
                Ico.Pal(10).B = &H0

                '黄色
                Ico.Pal(11).R = &HFF
                Ico.Pal(11).G = &HFF
                Ico.Pal(11).B = &H0

                '青
                Ico.Pal(12).R = &H0
                Ico.Pal(12).G = &H0
                Ico.Pal(12).B = &HFF

                '紫
                Ico.Pal(13).R = &HFF
                Ico.Pal(13).G = &H0
                Ico.Pal(13).B = &HFF

                '水色
                Ico.Pal(14).R = &H0
                Ico.Pal(14).G = &HFF
                Ico.Pal(14).B = &HFF

                '白
                Ico.Pal(15).R = &HFF
                Ico.Pal(15).G = &HFF
                Ico.Pal(15).B = &HFF

        End Select

    End Function

    '------------------------------------------------------------
    'アイコンの幅を計算し、バイト数を返します
    '------------------------------------------------------------
    Private Function GetbWidth(ByVal Width As Integer, ByVal BitCount As Integer) As Integer
        Dim bWidth As Integer

        ' Width * BitCount \ 8 drops a partly filled last byte, which the Select below then adds.
        bWidth = Width * BitCount \ 8


        '変則部分
        Select Case BitCount
            Case 1
                If Width Mod 8 <> 0 Then
                    bWidth = bWidth + 1
                End If
            Case 4
                If Width Mod 2 <> 0 Then
                    bWidth = bWidth + 1
                End If

        End Select


        '４の倍数じゃない場合 → ４の倍数に
        If bWidth Mod 4 <> 0 Then
            ' Rounds the row size up to a multiple of 4 bytes. Example: width 5 at 4 bits gives 20
            ' \ 8 = 2, the odd width adds 1 to make 3, and Int(3 / 4 + 1) * 4 = 4.
            bWidth = Int(bWidth / 4 + 1) * 4
        End If

        Return bWidth

    End Function

    '------------------------------------------------------------
    '使用するパレット数を返します
    '------------------------------------------------------------
    Private Function GetColorCount(ByRef Depth As Integer) As Integer
        ' Returns 2, 16 or 256 palette entries; 24 returns 0 and 32 matches no case, so it returns
        ' the default 0. Depth is ByRef but not changed.
        Select Case Depth
            Case 1, 4, 8
                Return 2 ^ Depth
            Case 24
                Return 0
        End Select

    End Function

    Private Sub Col2RGB(ByVal Col As Integer, ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
        ' Unpacks R from the low byte, G from the second byte and B from the third, which reverses
        ' the packing Add uses for full colour; the top byte is ignored.
        R = Col And &HFF&
        G = (Col And &HFFFF&) \ &H100
        B = (Col And &HFFFFFF) \ &H10000

    End Sub


    Private Sub ConvertICONDATAtoSaveData(ByRef ico As ICONDATA)
        Dim bWidth As Integer
        Dim dWidth As Integer
        Dim ColCount As Integer

        Dim data As SaveData
        Dim InfoH As BITMAPINFOHEADER
        Dim IconDirEntry As ICONDIRENTRY

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim red As Byte
        Dim green As Byte
        Dim blue As Byte
        Dim col As Integer
        Dim clrCol As System.Drawing.Color

        Dim pB() As Byte
        Dim pD() As Byte


        '0 < 幅 < 256 の場合
        If ico.Width > 255 Then
            ' A byte cannot hold 256, so widths of 256 or more are stored as 0; the same applies
            ' to height below.
            IconDirEntry.bWidth = 0
        Else
            IconDirEntry.bWidth = ico.Width
        End If

        '0 < 高さ < 256 の場合
        If ico.Height > 255 Then
            IconDirEntry.bHeight = 0
        Else
            IconDirEntry.bHeight = ico.Height
        End If

        '色数を取得
        ColCount = GetColorCount(ico.ColorDepth)
        '256色でない場合、色数設定
        IconDirEntry.bColorCount = ColCount Mod 256
        IconDirEntry.bReserved = 0

        IconDirEntry.wPlanes = 1
        IconDirEntry.wBitCount = ico.ColorDepth


        ' Example for a 16 x 16, 16-colour icon: dWidth = 16 * 4 \ 8 = 8 and bWidth =
        ' GetbWidth(16, 1) = 2, rounded up to 4.
        dWidth = GetbWidth(ico.Width, ico.ColorDepth)   'データ部分の幅を計算
        bWidth = GetbWidth(ico.Width, 1)                'AND部分の幅を計算


        Select Case ico.ColorDepth
            ' Continuing the example: 16 * (8 + 4) + 40 + 16 * 4 = 296 bytes, the size of the
            ' header, palette, colour rows and mask rows that Save writes.
            Case 1, 4, 8
                'ビットカウント < 24 のデータサイズ
                IconDirEntry.dwBytesInRes = ico.Height * (dWidth + bWidth) + Len(InfoH) + ColCount * Len(ico.Pal(0))

            Case Else
                'データサイズ
                IconDirEntry.dwBytesInRes = ico.Height * (dWidth + bWidth) + Len(InfoH)

        End Select

        '仮のインフォヘッダー設定
        InfoH.biSize = Len(InfoH)
        InfoH.biWidth = ico.Width
        ' Doubled because the height covers both the colour rows and the mask rows stored after
        ' them.
        InfoH.biHeight = ico.Height * 2
        InfoH.biPlanes = 1
        InfoH.biBitCount = ico.ColorDepth
        InfoH.biSizeImage = (ico.Height) * (dWidth + bWidth)


        'データ部分
        ReDim pD(dWidth * ico.Height - 1)

        ' k counts output rows and m is the byte within the current row. Rows are emitted
        ' bottom-up because i runs from the last row to 0, and bytes past the used part of each
        ' row stay 0 from ReDim as padding.
        k = 0

        '色数で場合分け
        Select Case ico.ColorDepth
            Case 1
                ' Each Color here is palette index 0 or 1, and eight pixels go into one byte with
                ' the leftmost pixel in the high bit. Example: pixels 1,0,1,0,0,0,0,1 give 128 +
                ' 32 + 1 = 161.
                For i = ico.Height - 1 To 0 Step -1
                    For j = 0 To ico.Width - 1 Step 8
                        ' This reads Data(j + 7, i); NewIcon sizes Data to a multiple of 8 columns,
                        ' and the columns past the width hold 0.
                        col = ico.Data(j, i).Color * 128 + ico.Data(j + 1, i).Color * 64 + ico.Data(j + 2, i).Color * 32 + _
                              ico.Data(j + 3, i).Color * 16 + ico.Data(j + 4, i).Color * 8 + ico.Data(j + 5, i).Color * 4 + _
                              ico.Data(j + 6, i).Color * 2 + ico.Data(j + 7, i).Color

                        '計算したカラーコードを設定
                        pD(k * dWidth + m) = col

                        m += 1
                        '最後まで書き込みが終わったら次の行へ
                        If m = (ico.Width + 7) \ 8 Then
                            k += 1
                            m = 0
                        End If

                    Next


                Next

            Case 4

                For i = ico.Height - 1 To 0 Step -1
                    For j = 0 To ico.Width - 1 Step 2

                        ' Two pixels per byte with the left pixel in the high nibble. Example:
                        ' indexes 3 and 10 give 48 + 10 = 58; for an odd width, j + 1 reads a
                        ' padding column that holds 0.
                        col = ico.Data(j, i).Color * 16 + ico.Data(j + 1, i).Color

                        '計算したカラーコードを設定
                        pD(k * dWidth + m) = col

                        m += 1
                        '最後まで書き込みが終わったら次の行へ
                        If m = (ico.Width + 1) \ 2 Then
                            k += 1
                            m = 0
                        End If

                    Next
                Next

            Case 8
                For i = ico.Height - 1 To 0 Step -1
                    For j = 0 To ico.Width - 1
                        ' One palette index byte per pixel; the row is complete once Width bytes
                        ' are written.
                        pD(k * dWidth + m) = ico.Data(j, i).Color

                        m += 1
                        '最後まで書き込みが終わったら次の行へ
                        If m = ico.Width Then
                            k += 1
                            m = 0
                        End If

                    Next
                Next

            Case 24
                For i = ico.Height - 1 To 0 Step -1
                    For j = 0 To ico.Width - 1

                        ' The packed value is split and written as blue, green, red, the byte
                        ' order DIB pixels use.
                        Col2RGB(ico.Data(j, i).Color, red, green, blue)

                        pD(k * dWidth + m) = blue
                        pD(k * dWidth + m + 1) = green
                        pD(k * dWidth + m + 2) = red

                        m += 3
                        '最後まで書き込みが終わったら次の行へ
                        If m = ico.Width * 3 Then
                            k += 1
                            m = 0
                        End If

                    Next
                Next

            Case 32
                For i = ico.Height - 1 To 0 Step -1
                    For j = 0 To ico.Width - 1

                        ' Color holds the ToArgb value stored by Add, written as B, G, R, A, so
                        ' alpha is kept per pixel as well as in the mask.
                        clrCol = Drawing.Color.FromArgb(ico.Data(j, i).Color)
                        pD(k * dWidth + m) = clrCol.B
                        pD(k * dWidth + m + 1) = clrCol.G
                        pD(k * dWidth + m + 2) = clrCol.R
                        pD(k * dWidth + m + 3) = clrCol.A

                        m += 4
                        '最後まで書き込みが終わったら次の行へ
                        If m = ico.Width * 4 Then
                            k += 1
                            m = 0
                        End If

                    Next
                Next
        End Select


        'AND部分
        ReDim pB(bWidth * ico.Height - 1)
        ' The counters are reset for the mask, whose rows are padded to bWidth bytes instead of
        ' dWidth.
        m = 0
        k = 0

        'すべての透過部分を白のマスクで塗り潰す
        For i = ico.Height - 1 To 0 Step -1
            For j = 0 To ico.Width - 1 Step 8
                ' Trans is 1 and Normal is 0, so each transparent pixel sets its bit in the AND
                ' mask. This also packs eight pixels per byte; the columns past the width are
                ' Normal.
                col = ico.Data(j, i).clType * 128 + ico.Data(j + 1, i).clType * 64 + ico.Data(j + 2, i).clType * 32 + _
                      ico.Data(j + 3, i).clType * 16 + ico.Data(j + 4, i).clType * 8 + ico.Data(j + 5, i).clType * 4 + _
                      ico.Data(j + 6, i).clType * 2 + ico.Data(j + 7, i).clType


                '計算したカラーコードを設定
                pB(k * bWidth + m) = col

                m += 1
                '最後まで書き込みが終わったら次の行へ
                If m = (ico.Width + 7) \ 8 Then
                    k += 1
                    m = 0
                End If

            Next
        Next

        'コレクション追加
        colIconEntry.Add(IconDirEntry)

        ' The entry and this SaveData are appended in the same order, so index i of colIconEntry
        ' and colIconData refers to the same image; Save pairs them by that index.
        data = New SaveData()
        data.BmpInfoH = InfoH

        '色数でコピーするパレットを決定
        Select Case ico.ColorDepth
            Case 1, 4, 8
                data.Pal = ico.Pal

            Case Else
                data.Pal = Nothing

        End Select

        data.DXor = pD
        data.DAnd = pB
        ' Matches the palette size counted in dwBytesInRes: 2, 16 or 256 entries, or 0 for 24 and
        ' 32 bit images.
        data.cc = ColCount

        colIconData.Add(data)

    End Sub

    Private Function CreateVistaPngSaveData() As ICONDIRENTRY
        ' For a structure, Nothing returns a zeroed entry; Save calls this only when an image is
        ' set.
        If vistaPngImage Is Nothing Then
            Return Nothing
        End If

        Dim ico As ICONDIRENTRY
        ico.wPlanes = 1
        ico.wBitCount = 32

        Dim mstream As System.IO.MemoryStream
        Try
            mstream = New System.IO.MemoryStream()
            ' The image is encoded again on each call, and the bytes are kept in vistaPngBuffer
            ' for Save to write after the directory; width, height and colour count are left at 0.
            vistaPngImage.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            vistaPngBuffer = mstream.GetBuffer()
            ico.dwBytesInRes = CInt(mstream.Length)
        Finally
            mstream.Close()
        End Try

        Return ico
    End Function

    '------------------------------------------------------------
    '機能：
    '　　　　アイコンの追加
    '------------------------------------------------------------
    Public Sub Add(ByVal iconItem As Drawing.Icon, Optional ByVal type As ICONTYPE = ICONTYPE.Col_ALPHA)
        ' The icon is first turned into a Bitmap by the IconPlus converter, then takes the same
        ' path as a bitmap passed in directly.
        Dim converter As New IconPlus
        Dim bmp As Bitmap = converter.GetAlphaIconBitmap(iconItem)
        Add(bmp, type)
    End Sub

    '------------------------------------------------------------
    '機能：
    '　　　　アイコンの追加
    '------------------------------------------------------------
    Public Sub Add(ByVal bitmapItem As Drawing.Bitmap, Optional ByVal type As ICONTYPE = ICONTYPE.Col_ALPHA)
        Dim ico As ICONDATA

        Dim i As Integer
        Dim j As Integer

        Dim colorIndex As Integer
        Dim col As System.Drawing.Color
        Dim rgb As System.Drawing.Color

        Dim colList As Hashtable

        ico = New ICONDATA()
        NewIcon(type, bitmapItem.Width, bitmapItem.Height, ico)

        colList = New Hashtable()
        ' The Using block disposes the BitmapBits after the scan; Data is read as (x, y), matching
        ' ico.Data.
        Using bitmapData As New BitmapBits(bitmapItem)
            For i = 0 To bitmapItem.Width - 1
                For j = 0 To bitmapItem.Height - 1

                    col = bitmapData.Data(i, j)
                    Select Case type
                        Case ICONTYPE.Col_ALPHA
                            ico.Data(i, j).Color = col.ToArgb()
                        Case ICONTYPE.Col_FULL
                            ' Packs R into the low byte, then G, then B, so R = &H12, G = &H34, B
                            ' = &H56 gives &H563412; Col2RGB reverses this on Save.
                            ico.Data(i, j).Color = col.B * 256 * 256 + col.G * 256 + col.R
                        Case ICONTYPE.Col_2, ICONTYPE.Col_16, ICONTYPE.Col_256
                            ' Alpha is forced to 255 so colours that differ only in alpha share
                            ' one palette index. Indexes are handed out in the order colours are
                            ' first seen; once the palette is full, the nearest colour's index is used.
                            rgb = Drawing.Color.FromArgb(255, col.R, col.G, col.B)
                            If colList.ContainsKey(rgb) Then
                                colorIndex = colList(rgb)
                            ElseIf colList.Count < ico.Pal.Length Then
                                colorIndex = colList.Count
                                colList.Add(rgb, colorIndex)
                            Else
                                colorIndex = NearestPaletteIndex(colList, rgb)
                            End If
                            ico.Data(i, j).Color = colorIndex
                    End Select

                    '透過なビットを設定する
                    If col.A < 128 Then
                        ' Pixels with alpha below 128 get the Trans flag; for example alpha 127 is
                        ' transparent and 128 is not. The colour or index is still stored.
                        ico.Data(i, j).clType = ICONCOLORTYPE.Trans
                    End If
                Next
            Next
        End Using

        Select Case type
            ' colList maps colour to index, so it is copied into a SortedList keyed by index to
            ' fill the palette in index order; slots beyond the colours found keep their
            ' DefaultPalette values.
            Case ICONTYPE.Col_2, ICONTYPE.Col_16, ICONTYPE.Col_256
                Dim colors As SortedList
                colors = New SortedList()
                Dim e As IEnumerator = colList.GetEnumerator
                Dim cur As DictionaryEntry
                Do While (e.MoveNext())
                    cur = e.Current
                    colors.Add(cur.Value, cur.Key)
                Loop

                e = colors.GetEnumerator()
                Dim palIndex As Integer
                Dim entry As DictionaryEntry
                Dim c As Color
                palIndex = 0
                Do While (e.MoveNext)
                    entry = e.Current()
                    c = entry.Value
                    ico.Pal(palIndex).R = c.R
                    ico.Pal(palIndex).G = c.G
                    ico.Pal(palIndex).B = c.B
                    palIndex += 1

                    ' colList never holds more colours than the palette has slots.
                    If palIndex >= ico.Pal.Length Then
                        Exit Do
                    End If
                Loop

        End Select

        ' Only the in-memory ICONDATA is stored here; building the file bytes waits until Save.
        colIcon.Add(ico)
    End Sub

    '------------------------------------------------------------
    'パレットに登録済みの色のうち、最も近い色の番号を返します
    '------------------------------------------------------------
    Private Function NearestPaletteIndex(ByVal colList As Hashtable, ByVal col As Color) As Integer
        ' Uses the squared RGB distance. Example: for (200,10,10), red (255,0,0) scores 3025 + 100
        ' + 100 = 3225 and black scores 40200, so red's index wins; on a tie, the strict < keeps
        ' the first colour the Hashtable enumerates.
        Dim intMin As Integer = Integer.MaxValue
        Dim intDistance As Integer
        For Each cur As DictionaryEntry In colList
            Dim c As Color = cur.Key
            intDistance = (CInt(c.R) - col.R) ^ 2 + (CInt(c.G) - col.G) ^ 2 + (CInt(c.B) - col.B) ^ 2
            If intDistance < intMin Then
                intMin = intDistance
                NearestPaletteIndex = cur.Value
            End If
        Next
    End Function

    ''' <summary>
    ''' Read only when Save runs, where it adds the 17-byte gaps to the computed offsets; nothing is
    ''' written into those gaps.
    ''' </summary>
    Public Property FineThumbnail() As Boolean
        Get
            Return blnFineThumbnail
        End Get
        Set(ByVal value As Boolean)
            blnFineThumbnail = value
        End Set
    End Property

    '------------------------------------------------------------
    '機能：
    '　　　　アイコンの保存
    '------------------------------------------------------------
    Public Sub Save(ByVal FileName As String)
        ' Recreated on each call so Save can run again; the queued images in colIcon are kept.
        colIconEntry = New ArrayList()
        colIconData = New ArrayList()
        colIconEntrySave = New ArrayList()

        Dim icoEntry As ICONDIRENTRY
        Dim filehandle As Short

        'アイコンの書き込み用データを作成
        Dim cnt As Integer = 0
        Dim e As IEnumerator = colIcon.GetEnumerator

        Do While (e.MoveNext)
            Me.ConvertICONDATAtoSaveData(e.Current)
            cnt += 1
        Loop

        Dim entryPos As Integer
        Dim icoHd As ICONDIR
        icoHd.idReserved = 0
        icoHd.idType = 1
        ' One entry per queued bitmap, plus one more for the PNG image when it is set.
        icoHd.idCount = colIconEntry.Count()
        If vistaPngImage IsNot Nothing Then
            icoHd.idCount += 1
        End If

        'オフセットを計算する（PNG のエントリーも含める）
        entryPos = Len(icoHd) + Len(icoEntry) * icoHd.idCount

        ' Example: two bitmap images and no PNG give 6 + 16 * 2 = 38, and with FineThumbnail the
        ' first image starts at 55.
        If blnFineThumbnail Then
            entryPos += 17
        End If

        For i As Integer = 0 To colIconEntry.Count - 1
            icoEntry = CType(colIconEntry(i), ICONDIRENTRY)
            ' Each image starts where the previous one ended, plus the gap when FineThumbnail is
            ' on.
            icoEntry.dwImageOffset = entryPos
            entryPos += icoEntry.dwBytesInRes
            If blnFineThumbnail Then
                entryPos += 17
            End If
            colIconEntrySave.Add(icoEntry)
        Next

        If vistaPngImage IsNot Nothing Then
            ' The PNG entry goes last, after all bitmap entries; this call also fills
            ' vistaPngBuffer, which is written below.
            Dim ico As ICONDIRENTRY = CreateVistaPngSaveData()
            ico.dwImageOffset = entryPos
            entryPos += ico.dwBytesInRes
            If blnFineThumbnail Then
                entryPos += 17
            End If
            colIconEntrySave.Add(ico)
        End If

        'セーブ
        filehandle = FreeFile()

        ' Binary mode does not truncate an existing file, so deleting it first stops bytes from a
        ' longer old file from remaining at the end.
        If System.IO.File.Exists(FileName) Then
            System.IO.File.Delete(FileName)
        End If

        ' FilePut without a record number writes at the current position, so the 6-byte header and
        ' the 16-byte entries follow each other from the start of the file.
        FileOpen(filehandle, FileName, OpenMode.Binary)

        'icon header
        FilePut(filehandle, icoHd)

        'icon entry
        For i As Integer = 0 To colIconEntrySave.Count() - 1
            icoEntry = CType(colIconEntrySave(i), ICONDIRENTRY)
            FilePut(filehandle, icoEntry)
        Next

        'icon pixel data
        For i As Integer = 0 To colIconData.Count() - 1
            Dim data As SaveData
            data = CType(colIconData(i), SaveData)
            ' Visual Basic file positions start at 1, hence the + 1 on the 0-based offset; index i
            ' also selects the matching entry because the PNG entry comes after every bitmap
            ' entry.
            Seek(filehandle, (CType(colIconEntrySave(i), ICONDIRENTRY)).dwImageOffset + 1)

            FilePut(filehandle, data.BmpInfoH)

            If Not data.Pal Is Nothing Then
                ' Writes cc entries of 4 bytes each, the same palette size counted in
                ' dwBytesInRes.
                For j As Integer = 0 To data.cc - 1
                    FilePut(filehandle, data.Pal(j))
                Next j

            End If

            ' Colour rows are written first, then mask rows, both bottom-up as built in
            ' ConvertICONDATAtoSaveData.
            FilePut(filehandle, data.DXor)
            FilePut(filehandle, data.DAnd)

        Next

        If vistaPngImage IsNot Nothing Then
            ' The PNG entry is the last one in colIconEntrySave, so its offset is read from there.
            Seek(filehandle, (CType(colIconEntrySave(colIconEntrySave.Count - 1), ICONDIRENTRY)).dwImageOffset + 1)
            FilePut(filehandle, vistaPngBuffer)
        End If


        FileClose(filehandle)

    End Sub

    Public Property VistaPngResource() As Bitmap
        Get
            Return vistaPngImage
        End Get
        Set(ByVal value As Bitmap)
            ' Assigning a different image or Nothing clears the encoded bytes; with Nothing, the
            ' next Save writes no PNG entry.
            If value Is Nothing OrElse Not value.Equals(vistaPngImage) Then
                vistaPngImage = value
                vistaPngBuffer = Nothing
            End If
        End Set
    End Property
End Class
End Namespace
