''' <summary>
''' Collects images through Add and turns them into icon file data only when Save runs.
''' </summary>
Public Class MultiIconWriter
	Public Enum ICONTYPE
		Col_2 = 0
		Col_16 = 1
		Col_256 = 2
		Col_FULL = 3
		Col_ALPHA = 4
	End Enum
	Public Enum ICONCOLORTYPE
		Normal = 0
		Trans = 1
	End Enum
	Public Structure ICONCOLOR
		Public Color As Int32
		Public clType As ICONCOLORTYPE
	End Structure
	Public Structure RGBDATA
		Public B As Byte
		Public G As Byte
		Public R As Byte
		Public n As Byte
	End Structure 'RGBData
	'
	Public Structure ICONDATA
		''' <summary>
		''' Indexed as (x, y) with y = 0 at the top row. Color holds a palette index up to 8 bpp, R
		''' in the low byte for 24 bpp, and ARGB for 32 bpp.
		''' </summary>
		Public Data(,) As ICONCOLOR
		Public Pal() As RGBDATA
		Public Width As Int32
		Public Height As Int32
		Public ColorType As ICONTYPE
		Public ColorDepth As Int32
	End Structure 'IconData
	'
	' Public Vars
	Public Structure ICONDIR
		Dim idReserved As Short
		' Reserved (must be 0)
		Dim idType As Short
		' Resource Type (1 for icons)
		Dim idCount As Short
		' How many images?
	End Structure
	Public Structure ICONDIRENTRY
		Dim bWidth As Byte
		' Width, in pixels, of the image
		Dim bHeight As Byte
		' Height, in pixels, of the image
		Dim bColorCount As Byte
		' Number of colors in image (0 if >=8bpp)
		Dim bReserved As Byte
		' Reserved ( must be 0)
		Dim wPlanes As Short
		' Color Planes
		Dim wBitCount As Short
		' Bits per pixel
		Dim dwBytesInRes As Int32
		' How many bytes in this resource?
		Dim dwImageOffset As Int32
		' Where in the file is this image?
	End Structure
	
	Public Structure BITMAPINFOHEADER
		Dim biSize As Int32
		Dim biWidth As Int32
		Dim biHeight As Int32
		Dim biPlanes As Short
		Dim biBitCount As Short
		Dim biCompression As Int32
		Dim biSizeImage As Int32
		Dim biXPelsPerMeter As Int32
		Dim biYPelsPerMeter As Int32
		Dim biClrUsed As Int32
		Dim biClrImportant As Int32
	End Structure

	'__________________________________________________
	' Save the disk data for writing the icon to disk
	'
	Private Structure SaveData
		''' <summary>
		''' XOR and AND rows are stored bottom row first, each padded to 4 bytes.
		''' </summary>
		Dim DXor() As Byte
		Dim DAnd() As Byte
		Dim BmpInfoH As BITMAPINFOHEADER
		Dim Pal() As RGBDATA
		Dim cc As Integer
	End Structure

	#Region " Private Icon Writes Functions "
	' Create a new icon by passing its type an dimensions
	' Returns:
	'	True	- The icon is created properly
	'	False	- If there is an error creating the icon
	'
	Private Function NewIcon(ByVal ColorType As ICONTYPE, ByVal Width As Int32, ByVal Height As Int32, ByRef Ico As ICONDATA) As Boolean
		' Check parameters
		If Not (Width <= 0 Or Height <= 0) AndAlso Not (ColorType < 0 Or ColorType > 4) Then
			' Set global icondata values. Data gets a multiple of 8 columns, so packing eight pixels
			' per byte may read past the width; those columns hold 0.
			ReDim Ico.Data(((Width + 7) \ 8) * 8 - 1, Height - 1)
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
			' Up to 8 bpp the palette has 2^depth slots, for example 8 bpp gives indexes 0 to 255.
			' Deeper images get one unused slot.
			If Ico.ColorDepth <= 8 Then ReDim Ico.Pal(CInt(2 ^ Ico.ColorDepth - 1)) Else ReDim Ico.Pal(0)
			' Set the default palette
			DefaultPalette(Ico)
			'
			Return True
		End If
		'
		' ERROR
	End Function
	' Set the default palette for the icon
	' Returns:
	'	True	- The palette is set properly
	'	False	- If there is an error setting the palette
	'
	Private Function DefaultPalette(ByRef Ico As ICONDATA) As Boolean
		' For 1 bpp only index 1 is set, so index 0 keeps its zero value, which is black.
		Select Case Ico.ColorDepth
			Case 1
				'white color for transparent
				Ico.Pal(1).R = 255
				Ico.Pal(1).G = 255
				Ico.Pal(1).B = 255
			Case 4, 8
				' Black
				Ico.Pal(0).R = 0
				Ico.Pal(0).G = 0
				Ico.Pal(0).B = 0
				' Dark Red
				Ico.Pal(1).R = 128
				Ico.Pal(1).G = 0
				Ico.Pal(1).B = 0
				' Dark Green
				Ico.Pal(2).R = 0
				Ico.Pal(2).G = 128
				Ico.Pal(2).B = 0
				' Dark Yellow
				Ico.Pal(3).R = 128
				Ico.Pal(3).G = 128
				Ico.Pal(3).B = 0
				' Dark Blue
				Ico.Pal(4).R = 0
				Ico.Pal(4).G = 0
				Ico.Pal(4).B = 128
				' Dark Magenta
				Ico.Pal(5).R = 128
				Ico.Pal(5).G = 0
				Ico.Pal(5).B = 128
				' Dark Cyan
				Ico.Pal(6).R = 0
				Ico.Pal(6).G = 128
				Ico.Pal(6).B = 128
				' Light gray
				Ico.Pal(7).R = 192
				Ico.Pal(7).G = 192
				Ico.Pal(7).B = 192
				' Dark gray
				Ico.Pal(8).R = 128
				Ico.Pal(8).G = 128
				Ico.Pal(8).B = 128
				' Red
				Ico.Pal(9).R = 255
				Ico.Pal(9).G = 0
				Ico.Pal(9).B = 0
				' Green
				Ico.Pal(10).R = 0
				Ico.Pal(10).G = 255
				Ico.Pal(10).B = 0
				' Yellow
				Ico.Pal(11).R = 255
				Ico.Pal(11).G = 255
				Ico.Pal(11).B = 0
				' Blue
				Ico.Pal(12).R = 0
				Ico.Pal(12).G = 0
				Ico.Pal(12).B = 255
				' Magenta
				Ico.Pal(13).R = 255
				Ico.Pal(13).G = 0
				Ico.Pal(13).B = 255
				' Cyan
				Ico.Pal(14).R = 0
				Ico.Pal(14).G = 255
				Ico.Pal(14).B = 255
				' White
				Ico.Pal(15).R = 255
				Ico.Pal(15).G = 255
				Ico.Pal(15).B = 255
		End Select
		'
	End Function
	'__________________________________________________
	' Returns the number of colors on the pallete if the color depth is under 24bits
	'
	Private Function GetColorCount(ByRef Depth As Int32) As Int32
		Dim lRet As Int32
		'
		Select Case Depth
			Case 1, 4, 8
				' Depth 32 matches no case and returns 0, like 24, so truecolour entries report no
				' palette.
				lRet = CInt(2 ^ Depth)
				'
			Case 24
				lRet = 0
		End Select
		GetColorCount = lRet
	End Function
	' Saving icon functions
	'
	' Returns a bit string for a picture in HasBits array (not actually a string)
	'
	Private Function GetbWidth(ByVal Width As Int32, ByVal BitCount As Int32) As Int32
		' The 'bit string' (byte array) must be long enough to contain all of the bits.
		Dim nTemp As Int32
		' Calc proper bitstring length
		nTemp = Width * BitCount \ 8
		Select Case BitCount
			Case 1
				If Width Mod 8 <> 0 Then nTemp = nTemp + 1
			Case 4
				If Width Mod 2 <> 0 Then nTemp = nTemp + 1
		End Select
		' It's a good idea to pad this string to a DWORD boundary.
		If nTemp Mod 4 <> 0 Then nTemp = CInt(Int(nTemp / 4 + 1) * 4)
		'
		GetbWidth = nTemp
	End Function
	'__________________________________________________
	' Convert the RGB color stored in the Integer to R, G and B values.
	'
	Private Sub Col2RGB(ByVal Col As Int32, ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
		' R is the low byte, matching the packing B*65536 + G*256 + R used in Add.
		R = CByte(Col And 255L)
		G = CByte((Col And 65535L) \ 256L)
		B = CByte((Col And 16777215) \ 65536)
	End Sub
	'
	Private colIconEntry As ArrayList
	Private colIconData As ArrayList
	Private colIconEntrySave As ArrayList
	Private Sub ConvertICONDATAtoSaveData(ByRef ico As ICONDATA)
		Dim R As Byte
		Dim G As Byte
		Dim B As Byte
		Dim tmpBITMAPINFOHEADER As BITMAPINFOHEADER
		Dim xWidthXOR As Int32
		Dim xWidthAND As Int32
		Dim x As Int32
		Dim y As Int32
		Dim cc As Int32
		Dim byteValue As Int32
		Dim xorData() As Byte
		Dim andData() As Byte
		Dim jj As Int32
		Dim tmpIconDirEntry As ICONDIRENTRY
		'
		Dim j As Int32
		'
		' 1. Write the ICONDIRENTRY
		' 1.a Read dimmensions
		If ico.Width > 255 Then
			tmpIconDirEntry.bWidth = 0
		Else
			tmpIconDirEntry.bWidth = CByte(ico.Width)
		End If
		If ico.Height > 255 Then
			tmpIconDirEntry.bHeight = 0
		Else
			tmpIconDirEntry.bHeight = CByte(ico.Height)
		End If
		' 1.b Read color count
		cc = GetColorCount(ico.ColorDepth)
		' 256 colours are stored as 0 in the byte field.
		tmpIconDirEntry.bColorCount = CByte(cc Mod 256)
		' 1.c Reserved (always 0)
		tmpIconDirEntry.bReserved = 0
		' 1.d Number of planes in the image (always 1)
		tmpIconDirEntry.wPlanes = 1
		' 1.e BitsPerPixel
		tmpIconDirEntry.wBitCount = CShort(ico.ColorDepth)
		' 1.f Size of the image in bytes
		xWidthXOR = GetbWidth(ico.Width, ico.ColorDepth)
		xWidthAND = GetbWidth(ico.Width, 1)
		'
		Select Case ico.ColorDepth
			Case 1, 4, 8
				' For example, 32x32 at 8 bpp gives 32*(32+4) + 40 + 256*4 = 2216 bytes.
				tmpIconDirEntry.dwBytesInRes = ico.Height * (xWidthXOR + xWidthAND) + Len(tmpBITMAPINFOHEADER) + (cc * Len(ico.Pal(0)))
			Case Else	' 24, 32
				tmpIconDirEntry.dwBytesInRes = ico.Height * (xWidthXOR + xWidthAND) + Len(tmpBITMAPINFOHEADER)
		End Select
		'
		' ---
		'	Remind that the Dword.dwImageOffset attribute will be written
		'	later because its value depends on the size of each icon image
		'
		'
		' 2. Write the BITMAPINFO
		' 2.a Size of the structure
		tmpBITMAPINFOHEADER.biSize = Len(tmpBITMAPINFOHEADER)
		' 2.b Width in pixels
		tmpBITMAPINFOHEADER.biWidth = ico.Width
		' 2.c Height in pixels
		tmpBITMAPINFOHEADER.biHeight = ico.Height * 2
		' 2.d Number of planes [ always 1]
		tmpBITMAPINFOHEADER.biPlanes = 1
		' 2.e Color depth [1,4,8 or 24]
		tmpBITMAPINFOHEADER.biBitCount = CShort(ico.ColorDepth)
		' 2.f Compression [always 0]
		' 2.g SizeImage; The size, in bytes, of the image.
		'		This may be set to zero for BI_RGB bitmaps.
		tmpBITMAPINFOHEADER.biSizeImage = ico.Height * (xWidthXOR + xWidthAND)
		' --- Write the object
		'
		' -.3. Save the XOR MAP data
		ReDim xorData(xWidthXOR * ico.Height - 1)
		Select Case ico.ColorDepth
			Case 1
				For y = ico.Height - 1 To 0 Step -1
					For j = 0 To ico.Width - 1 Step 8
						' Eight pixels per byte with the leftmost in the high bit. Reading j to
						' j+7 stays inside Data, whose columns are a multiple of 8.
						byteValue = (ico.Data(j + 0, y).Color * CInt(2 ^ 7)) + _
							 (ico.Data(j + 1, y).Color * CInt(2 ^ 6)) + _
							 (ico.Data(j + 2, y).Color * CInt(2 ^ 5)) + _
							 (ico.Data(j + 3, y).Color * CInt(2 ^ 4)) + _
							 (ico.Data(j + 4, y).Color * CInt(2 ^ 3)) + _
							 (ico.Data(j + 5, y).Color * CInt(2 ^ 2)) + _
							 (ico.Data(j + 6, y).Color * CInt(2 ^ 1)) + _
							 (ico.Data(j + 7, y).Color * CInt(2 ^ 0))
						' x is the byte within the current row and jj the output row. Bytes past
						' the pixel data stay zero as row padding.
						xorData(jj * xWidthXOR + x) = CByte(byteValue)
						x = x + 1
						If x = ((ico.Width + 7) \ 8) Then
							jj = jj + 1
							x = 0
						End If
					Next
				Next
			Case 4
				For y = ico.Height - 1 To 0 Step -1
					For j = 0 To ico.Width - 1 Step 2
						' Two pixels per byte with the left pixel in the high nibble.
						byteValue = (ico.Data(j, y).Color * CInt(2 ^ 4) + _
							  ico.Data(j + 1, y).Color)
						xorData(jj * xWidthXOR + x) = CByte(byteValue)
						x = x + 1
						If x = ((ico.Width + 1) \ 2) Then
							jj = jj + 1
							x = 0
						End If
					Next
				Next
			Case 8
				For y = ico.Height - 1 To 0 Step -1
					For j = 0 To ico.Width - 1
						xorData(jj * xWidthXOR + x) = CByte(ico.Data(j, y).Color)
						x = x + 1
						If x = ico.Width Then
							jj = jj + 1
							x = 0
						End If
					Next
				Next
			Case 24
				For y = ico.Height - 1 To 0 Step -1
					For j = 0 To ico.Width - 1
						Col2RGB(ico.Data(j, y).Color, R, G, B)
						' Written in B, G, R order as the bitmap format requires.
						xorData(jj * xWidthXOR + x) = B
						xorData(jj * xWidthXOR + x + 1) = G
						xorData(jj * xWidthXOR + x + 2) = R
						x = x + 3
						If x = (ico.Width * 3) Then
							jj = jj + 1
							x = 0
						End If
					Next
				Next
			Case 32
				Dim bgdata As System.Drawing.Color
				For y = ico.Height - 1 To 0 Step -1
					For j = 0 To ico.Width - 1
						' Alpha goes into the fourth byte of each pixel.
						bgdata = System.Drawing.Color.FromArgb(ico.Data(j, y).Color)
						xorData(jj * xWidthXOR + x) = bgdata.B
						xorData(jj * xWidthXOR + x + 1) = bgdata.G
						xorData(jj * xWidthXOR + x + 2) = bgdata.R
						xorData(jj * xWidthXOR + x + 3) = bgdata.A
						x = x + 4
						If x = (ico.Width * 4) Then
							jj = jj + 1
							x = 0
						End If
					Next
				Next
		End Select
		' -.4. Save the AND MAP data
		ReDim andData(xWidthAND * ico.Height - 1)
		'init
		x = 0
		jj = 0
		For y = ico.Height - 1 To 0 Step -1
			For j = 0 To ico.Width - 1 Step 8
				' A Trans pixel sets its mask bit, which marks it transparent. This loop runs for
				' every depth; the columns past the width are Normal.
				byteValue = (ico.Data(j + 0, y).clType * CInt(2 ^ 7)) + _
					 (ico.Data(j + 1, y).clType * CInt(2 ^ 6)) + _
					 (ico.Data(j + 2, y).clType * CInt(2 ^ 5)) + _
					 (ico.Data(j + 3, y).clType * CInt(2 ^ 4)) + _
					 (ico.Data(j + 4, y).clType * CInt(2 ^ 3)) + _
					 (ico.Data(j + 5, y).clType * CInt(2 ^ 2)) + _
					 (ico.Data(j + 6, y).clType * CInt(2 ^ 1)) + _
					 (ico.Data(j + 7, y).clType * CInt(2 ^ 0))
				andData(jj * xWidthAND + x) = CByte(byteValue)
				'
				x = x + 1
				If x = ((ico.Width + 7) \ 8) Then
					jj = jj + 1
					x = 0
				End If
			Next
		Next
		'
		' save the data
		'
		colIconEntry.Add(tmpIconDirEntry)
		Dim data As SaveData
		data.BmpInfoH = tmpBITMAPINFOHEADER
		Select Case ico.ColorDepth
			Case 1, 4, 8
				data.Pal = ico.Pal
			Case Else
				data.Pal = Nothing
		End Select
		data.DXor = xorData
		data.DAnd = andData
		data.cc = cc
		colIconData.Add(data)
	End Sub
	#End Region

	Private colIcon As New ArrayList

	Public Sub New()

	End Sub

	''' <summary>
	''' Turns the icon into a bitmap and adds that, with alpha as the default type.
	''' </summary>
	Public Sub Add(ByVal iconItem As System.Drawing.Icon, Optional ByVal type As ICONTYPE = ICONTYPE.Col_ALPHA)
		Dim bmpIconItem As System.Drawing.Bitmap = IconPlus.GetAlphaIconBitmap(iconItem)
		'
		Call Add(bmpIconItem, type)
	End Sub
	Public Sub Add(ByVal bitmapItem As System.Drawing.Bitmap, Optional ByVal type As ICONTYPE = ICONTYPE.Col_ALPHA)
		Dim icoList As New Hashtable
		Dim c As New System.Drawing.Color
		Dim colors As SortedList
		Dim e As IDictionaryEnumerator
		Dim palIndex As Integer
		Dim de As DictionaryEntry
		Dim ico As ICONDATA
		Dim i, j As Int32
		Dim colorIndex As Int32
		'
		'Initialize ICONDATA
		NewIcon(type, bitmapItem.Width, bitmapItem.Height, ico)
		'
		' Read width data
		For i = 0 To bitmapItem.Width - 1
			' Read height data
			For j = 0 To bitmapItem.Height - 1
				' Get the color in the bitmap
				c = bitmapItem.GetPixel(i, j)
				Select Case type
					Case ICONTYPE.Col_ALPHA
						ico.Data(i, j).Color = c.ToArgb
					Case ICONTYPE.Col_FULL
						' R sits in the low byte so Col2RGB can split it back.
						ico.Data(i, j).Color = c.B * 256 * 256 + c.G * 256 + c.R
					Case ICONTYPE.Col_2, ICONTYPE.Col_16, ICONTYPE.Col_256
						Dim rgb As New System.Drawing.Color
						' Alpha is forced to 255, so pixels with the same RGB but different alpha
						' share one palette index.
						rgb = System.Drawing.Color.FromArgb(255, c.R, c.G, c.B)
						If icoList.ContainsKey(rgb) Then
							colorIndex = CInt(icoList(rgb))
						ElseIf icoList.Count < ico.Pal.Length Then
							' A new colour gets the next index in first-seen order.
							colorIndex = icoList.Count
							icoList.Add(rgb, colorIndex)
						Else
							' The palette is full, so the nearest colour's index is used.
							colorIndex = NearestPaletteIndex(icoList, rgb)
						End If
						ico.Data(i, j).Color = colorIndex
				End Select
				' For every type, alpha below 128 marks the pixel transparent in the AND mask.
				If c.A < 128 Then
					ico.Data(i, j).clType = ICONCOLORTYPE.Trans
				End If
				'
			Next
		Next
		Select Case type
			Case ICONTYPE.Col_2, ICONTYPE.Col_16, ICONTYPE.Col_256
				colors = New SortedList
				' Keys and values are swapped and sorted by index, so palette slot n holds the
				' colour that was given index n.
				For Each de In icoList
					colors.Add(de.Value, de.Key)
				Next
				e = colors.GetEnumerator()
				palIndex = 0
				While (e.MoveNext())
					de = CType(e.Current, DictionaryEntry)
					c = CType(de.Value, System.Drawing.Color)
					ico.Pal(palIndex).R = c.R
					ico.Pal(palIndex).G = c.G
					ico.Pal(palIndex).B = c.B
					palIndex = palIndex + 1
					' Stops once all palette slots are filled.
					If palIndex >= ico.Pal.Length Then Exit While
				End While

		End Select

		colIcon.Add(ico)
	End Sub
	'__________________________________________________
	' Returns the index of the listed colour nearest to rgb.
	'
	Private Function NearestPaletteIndex(ByVal icoList As Hashtable, ByVal rgb As System.Drawing.Color) As Int32
		Dim intMin As Int32 = Int32.MaxValue
		Dim intDistance As Int32
		Dim de As DictionaryEntry
		For Each de In icoList
			Dim c As System.Drawing.Color = CType(de.Key, System.Drawing.Color)
			intDistance = (CInt(c.R) - rgb.R) * (CInt(c.R) - rgb.R) + (CInt(c.G) - rgb.G) * (CInt(c.G) - rgb.G) + (CInt(c.B) - rgb.B) * (CInt(c.B) - rgb.B)
			If intDistance < intMin Then
				intMin = intDistance
				NearestPaletteIndex = CInt(de.Value)
			End If
		Next
	End Function

	Private blnFineThumbnail As Boolean = True
	Public Property FineThumbnail() As Boolean
		Get
			Return blnFineThumbnail
		End Get
		Set(ByVal value As Boolean)
			blnFineThumbnail = value
		End Set
	End Property
	Public Sub Save(ByVal FileName As String)
		' The lists are rebuilt on each Save, so saving twice does not duplicate entries.
		colIconEntry = New ArrayList
		colIconData = New ArrayList
		colIconEntrySave = New ArrayList
		Dim j As Int16
		Dim x As Int32
		Dim icoHd As ICONDIR
		Dim icoEntry As ICONDIRENTRY
		Dim data As SaveData
		Dim o As Object
		Dim i As Int32 = 0
		For Each o In colIcon
			ConvertICONDATAtoSaveData(CType(o, ICONDATA))
			i = i + 1
		Next
		' Number of badges
		icoHd.idReserved = 0
		icoHd.idType = 1
		icoHd.idCount = CShort(colIconEntry.Count)
		' -3.(1+2+3+.+n) Calculate Image Offset
		Dim tmpImageOffset As Integer = Len(icoHd) + (Len(icoEntry) * colIconEntry.Count)
		' With FineThumbnail on, 17 bytes are skipped before each image. Those gap bytes are never
		' written.
		If blnFineThumbnail Then tmpImageOffset += 17 'fine thumbnail add 17 byte
		' Re - Write each Entry Header
		For x = 0 To colIconEntry.Count - 1
			icoEntry = CType(colIconEntry(x), ICONDIRENTRY)
			icoEntry.dwImageOffset = tmpImageOffset
			tmpImageOffset = tmpImageOffset + icoEntry.dwBytesInRes
			If blnFineThumbnail Then tmpImageOffset += 17 'fine thumbnail add 17 byte
			colIconEntrySave.Add(icoEntry)
		Next

		' -5.Everything is ok, so save all
		j = CShort(FreeFile())
		If IO.File.Exists(FileName) Then
			' Binary mode does not truncate, so an older and longer file would keep its trailing
			' bytes.
			IO.File.Delete(FileName)
		End If
		FileOpen(j, FileName, OpenMode.Binary)
		' A record number of -1 writes at the current position.
		FilePut(j, icoHd, -1)

		For x = 0 To colIconEntrySave.Count - 1
			icoEntry = CType(colIconEntrySave(x), ICONDIRENTRY)
			FilePut(j, icoEntry, -1)
		Next
		Dim i2 As Int32
		For x = 0 To colIconData.Count - 1
			data = CType(colIconData(x), SaveData)
			' File positions in Seek count from 1, so the 0-based offset gets 1 added.
			Seek(j, CType(colIconEntrySave.Item(x), ICONDIRENTRY).dwImageOffset + 1)
			FilePut(j, data.BmpInfoH, -1)

			If Not IsNothing(data.Pal) Then
				' Writes exactly cc palette entries, matching the size counted in dwBytesInRes.
				For i2 = 0 To data.cc - 1
					FilePut(j, data.Pal(i2), -1)
				Next
			End If
			' False writes the raw bytes with no array descriptor.
			FilePut(j, data.DXor, -1, False)
			FilePut(j, data.DAnd, -1, False)
		Next
		FileClose(j)
	End Sub
End Class
