Public Class MultiIconReader
	''' <summary>
	''' Reads the 6-byte icon directory header from the current position of the reader's stream, so it
	''' must be built right after ReadIconFile has rewound the stream to 0.
	''' </summary>
	Private Class IconHeader
		' Reserved
		Public Reserved As Int16
		' Image Type
		Public Type As Int16
		' Count
		Public Count As Short

		Public Sub New(ByVal streamIconRead As System.IO.MemoryStream)
			' The reader is not closed, so the stream stays open and each later reader
			' continues from the position this one leaves.
			Dim brStream As New System.IO.BinaryReader(streamIconRead)
			With Me
				'
				'init
				'
				.Reserved = brStream.ReadInt16
				.Type = brStream.ReadInt16
				.Count = brStream.ReadInt16
				'
			End With
		End Sub
	End Class 'IconHeader
	'
	Private Class IconEntry
		' Width
		Public Width As Byte
		' Height
		Public Height As Byte
		' Color Count
		Public ColorCount As Byte
		' Reserved
		Public Reserved As Byte
		' Planes
		Public Planes As Int16
		' Bit Count
		Public BitCount As Int16
		' Bytes in Resource
		Public BytesInResource As Integer
		' Image Offset
		Public ImageOffset As Integer
		'
		Public Sub New(ByVal streamIconRead As System.IO.MemoryStream)
			' Each entry consumes 16 bytes, so entries must be built in file order straight after
			' the header.
			Dim brStream As New System.IO.BinaryReader(streamIconRead)
			With Me
				'
				'init
				'
				.Width = brStream.ReadByte
				.Height = brStream.ReadByte
				.ColorCount = brStream.ReadByte
				.Reserved = brStream.ReadByte
				.Planes = brStream.ReadInt16
				.BitCount = brStream.ReadInt16
				.BytesInResource = brStream.ReadInt32
				.ImageOffset = brStream.ReadInt32
				'
			End With
		End Sub
	End Class 'IconEntry
	'
	Private streamIconRead As System.IO.MemoryStream
	'
	Private myIconHeader As IconHeader
	Private colIconEntry As New ArrayList
	Public Sub New(ByVal FileName As String)
		'
		ReadIconFile(FileName)
		' The header is read first and its Count decides how many 16-byte entries follow.
		myIconHeader = New IconHeader(streamIconRead)
		Dim x As Int32
		For x = 1 To myIconHeader.Count
			colIconEntry.Add(New IconEntry(streamIconRead))
		Next
		'
	End Sub
	Private Sub ReadIconFile(ByVal FileName As String)
		Dim fsA As New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
		' VB array bounds are upper indexes, so the last index is one less than the file length.
		Dim baTmp(CInt(fsA.Length) - 1) As Byte
		fsA.Read(baTmp, 0, CInt(fsA.Length))
		fsA.Close()
		'
		streamIconRead = New IO.MemoryStream(baTmp)
		streamIconRead.Seek(0, 0)
	End Sub
	Private Function GetSizes() As ArrayList
		Dim RetVal As New ArrayList
		Dim orgValue As Object
		Dim newValue As System.Drawing.Size

		For Each orgValue In colIconEntry
			' A stored 0 means 256 in the ICO format.
			newValue = New System.Drawing.Size(If(CType(orgValue, IconEntry).Width = 0, 256, CType(orgValue, IconEntry).Width), If(CType(orgValue, IconEntry).Height = 0, 256, CType(orgValue, IconEntry).Height))
			RetVal.Add(newValue)
		Next
		'
		Return RetVal
	End Function
	Private Function CreateSingleIcon(ByVal Index As Integer) As System.Drawing.Icon
		Dim myIE As IconEntry = CType(colIconEntry(Index), IconEntry)
		' Rejects an entry whose offset or size points past the end of the stream before any image
		' bytes are copied.
		If myIE.ImageOffset < 0 OrElse myIE.BytesInResource < 0 OrElse _
		   CLng(myIE.ImageOffset) > streamIconRead.Length OrElse _
		   CLng(myIE.BytesInResource) > streamIconRead.Length - CLng(myIE.ImageOffset) Then
			Throw New System.IO.InvalidDataException("The icon entry points outside the icon file.")
		End If
		Dim baTemp(myIE.BytesInResource - 1) As Byte
		Dim newIcon As System.Drawing.Icon
		Dim newIconHeader As Short = 1
		' 22 is the 6-byte header plus one 16-byte entry, so the image data starts right after the
		' single entry.
		Dim iHeaderOffset As Int32 = 22
		Dim msIcon As New System.IO.MemoryStream
		Dim bwTemp As New System.IO.BinaryWriter(msIcon)
		With bwTemp
			.Write(myIconHeader.Reserved)
			.Write(myIconHeader.Type)
			' The count is forced to 1 so the new stream is a one-image icon.
			.Write(newIconHeader)
			.Write(myIE.Width)
			.Write(myIE.Height)
			.Write(myIE.ColorCount)
			.Write(myIE.Reserved)
			.Write(myIE.Planes)
			.Write(myIE.BitCount)
			.Write(myIE.BytesInResource)
			.Write(iHeaderOffset)
			'
			streamIconRead.Seek(myIE.ImageOffset, 0)
			streamIconRead.Read(baTemp, 0, myIE.BytesInResource)
			.Write(baTemp)
			'
			.Flush()
		End With
		' Rewound because the Icon constructor reads from the current stream position.
		msIcon.Seek(0, 0)
		newIcon = New System.Drawing.Icon(msIcon, myIE.Width, myIE.Height)
		bwTemp.Close()
		Return newIcon
	End Function
	Public ReadOnly Property Count() As Int32
		Get
			Return myIconHeader.Count
		End Get
	End Property
	Public ReadOnly Property Sizes() As ArrayList
		Get
			Return GetSizes()
		End Get
	End Property
	Default Public ReadOnly Property Image(ByVal Index As Int32) As System.Drawing.Icon
		Get
			Return CreateSingleIcon(Index)
		End Get
	End Property
End Class
