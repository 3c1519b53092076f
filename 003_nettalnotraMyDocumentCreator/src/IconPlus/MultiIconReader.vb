Option Explicit On
Option Strict On

#Region " Imports "
Imports System.IO
Imports System.Runtime.InteropServices
#End Region

Namespace IconPlus
''' <summary>
''' Multiple icon file reader class
''' </summary>
Public Class MultiIconReader

#Region " Properties "

    ''' <summary>
    ''' Count of images in the resource
    ''' </summary>
    ''' <value>Read-only count of images in the icon "file"</value>
    Public ReadOnly Property Count() As Integer
        Get
            Return myIconHeader.Count
        End Get
    End Property

    ''' <summary>
    ''' Holds the different sizes of icon as an ArrayList of Size objects
    ''' </summary>
    ''' <value>Read-only ArrayList containing Size objects</value>
    Public ReadOnly Property Sizes() As ArrayList
        Get
            ' A new list is built on every call, so changing it does not affect the reader.
            Return GetSizes()
        End Get

    End Property

    ''' <summary>
    ''' Returns the selected icon part into a new Icon object
    ''' </summary>
    ''' <param name="Index">Index of the icon part</param>
    ''' <value>Read-only new Icon object</value>
    Default Public ReadOnly Property Image(ByVal Index As Integer) As Icon
        Get
            ' Every access builds a new Icon, which the caller then owns.
            Return CreateSingleIcon(Index)
        End Get
    End Property

#End Region

#Region " Private ICO File Structures "

    ''' <summary>
    ''' ICONHEADER structure 
    ''' </summary>
    ''' <remarks>
    ''' Each .ico file contains a 3-part header. This part is called ICONHEADER.
    ''' </remarks>
    ''' <remarks>
    ''' typedef struct 
    ''' {
    ''' 	WORD Reserved;	        // Reserved (must be 0)
    '''	    WORD Type;		        // Resource type (RES_ICON or RES_CURSOR)
    '''	    WORD Count;		        // How many images in this resource?
    ''' } ICONHEADER; 
    ''' </remarks>
    Private Class IconHeader
        Public Reserved As Short
        Public Type As Short
        Public Count As Short

        Public Sub New(ByVal streamIconRead As MemoryStream)            ' create object, read header from stream

            ' The reader is left undisposed because disposing a BinaryReader closes its stream,
            ' which is still needed for the entries and for image data.
            Dim brIconHeaderReader As BinaryReader = New BinaryReader(streamIconRead)

            Reserved = brIconHeaderReader.ReadInt16
            Type = brIconHeaderReader.ReadInt16
            Count = brIconHeaderReader.ReadInt16
        End Sub

    End Class

    ''' <summary>
    ''' ICONDIRENTRY structure
    ''' </summary>
    ''' <remarks>
    ''' This part of the .ico file contains information about a single icon. 
    ''' The struct contains the width, height and color depth. You can have 
    ''' any number of images in a single .ico file, each with a different 
    ''' IconEntry describing the image.
    ''' </remarks>
    ''' <remarks>
    ''' typedef struct
    ''' {
    '''  BYTE Width;	        // Width, in pixels, of the image
    '''  BYTE Height;	        // Height, in pixels, of the image
    '''  BYTE ColorCount;	    // Number of colors in image (0 if >=256)
    '''  BYTE reserved;	        // Reserved ( must be 0)
    '''  WORD Planes;	        // Color Planes
    '''  WORD BitCount;	        // Bits per pixel
    '''  DWORD BytesInRes;	    // How many bytes in this resource?
    '''  DWORD ImageOffset;	    // Where in the .ico file the data begins 
    ''' } ICONDIRENTRY
    ''' </remarks>
    Private Class IconEntry
        Public Width As Byte
        Public Height As Byte
        Public ColorCount As Byte
        Public Reserved As Byte
        Public Planes As Short
        Public BitCount As Short
        Public BytesInResource As Integer
        Public ImageOffset As Integer
        Public Sub New(ByVal streamIconRead As MemoryStream)            ' create object, read icon info from from stream

            ' Each entry advances the reader's stream by exactly 16 bytes, so entries must be
            ' created one after another straight after the header.
            Dim brIconEntry As BinaryReader = New BinaryReader(streamIconRead)

            Width = brIconEntry.ReadByte
            Height = brIconEntry.ReadByte
            ColorCount = brIconEntry.ReadByte
            Reserved = brIconEntry.ReadByte
            Planes = brIconEntry.ReadInt16
            BitCount = brIconEntry.ReadInt16
            BytesInResource = brIconEntry.ReadInt32
            ImageOffset = brIconEntry.ReadInt32
        End Sub
    End Class
#End Region

#Region " Private Vars "
    Private myIconHeader As IconHeader                      ' my IconHeader
    Private colIconEntry As ArrayList = New ArrayList()     ' my collection of IconEntry
    Private streamIconRead As MemoryStream                  ' work stream
#End Region

#Region " Public "

    ''' <summary>
    ''' Object constructor
    ''' </summary>
    ''' <remarks>Reads header and icon informations from the .ico file</remarks>
    Public Sub New(ByVal FileName As String)
        Dim iCount As Integer

        ReadIconFile(FileName)                                  ' load the file

        ' The header must be read before the entries, since both read in sequence from
        ' streamIconRead: 6 header bytes, then 16 bytes per entry.
        myIconHeader = New IconHeader(streamIconRead)           ' read header from the stream

        ' Count is a signed Short, so a zero or negative count reads no entries.
        For iCount = 1 To myIconHeader.Count
            colIconEntry.Add(New IconEntry(streamIconRead))     ' read all icon info from the stream
        Next

    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Reads in the .ico "file"
    ''' </summary>
    Private Sub ReadIconFile(ByVal FileName As String)

        Dim fsIconFile As New FileStream(FileName, FileMode.Open, FileAccess.Read)  ' my file
        ' CInt throws OverflowException for a file longer than Integer.MaxValue bytes.
        Dim iFileLength As Integer = CInt(fsIconFile.Length)
        Dim byFileData(iFileLength - 1) As Byte

        fsIconFile.Read(byFileData, 0, iFileLength)         ' read in the file content into my byte array
        fsIconFile.Close()                                  ' close file stream

        streamIconRead = New MemoryStream(byFileData)
        ' Header reading starts at byte 0.
        streamIconRead.Seek(0, SeekOrigin.Begin)

    End Sub

    ''' <summary>
    ''' Gets the sizes or resolutions of the icons it contains
    ''' </summary>
    ''' <remarks>
    ''' Uses width and height properties of the IconEntry objects
    ''' </remarks>
    Private Function GetSizes() As ArrayList
        Dim alResolutions As ArrayList = New ArrayList()    ' my ResulutionsList
        Dim icnEntry As IconEntry

        For Each icnEntry In colIconEntry
            With icnEntry
                ' A 0 width or height means 256 in the ICO format.
                alResolutions.Add(New Size(If(.Width = 0, 256, CInt(.Width)), If(.Height = 0, 256, CInt(.Height))))    ' add new Size object to my list
            End With
        Next

        Return alResolutions
    End Function

    ''' <summary>
    ''' Creates and Icon object from the chosen number
    ''' </summary>
    ''' <remarks>
    ''' The IcoFile class reads the data into the stream as 6 bytes of ICONHEADER, 
    ''' then n=IconCount *  16 bytes of ICONDIRENTRY, then the image data.
    ''' Simply, we will follow this pattern and prepare a stream containing all 
    ''' this information. First we will write the ICONHEADER into it, then write 
    ''' our selected ICONDIRENTRY structure, and finally read the ICONDATA for 
    ''' our image from the source stream and write it into our destination stream. 
    ''' When the work is done, we seek to the beginning of the stream and let the 
    ''' Icon class operate on it to create itself from the icon file data in the 
    ''' stream as usual.
    ''' </remarks>
    ''' <remarks>
    ''' The next thing we have to do is to create a new icon we can use.
    ''' Notice that we only wrote the header and the entry for the icon we are 
    ''' trying to create. So by the time we write the icon data, our destination 
    ''' stream will be 22 bytes long, 
    ''' ICON_HEADER_Size (6) + ICON_DIR_ENTRY_Size(16) 
    ''' So we write the icon data starting at offset 22.
    ''' </remarks>
    Private Function CreateSingleIcon(ByVal Index As Integer) As Icon
        Dim csIcon As Icon                                              ' my new Icon
        Dim byIconData As Byte()                                        ' my icon data
        ' Index is zero-based over the entries read in the constructor; an index outside them
        ' makes ArrayList throw ArgumentOutOfRangeException.
        Dim btIconEntry As IconEntry = CType(colIconEntry(Index), IconEntry)    ' the source ICONDIR
        Dim msIconGen As MemoryStream                                   ' my work stream
        Dim bwStreamWriter As BinaryWriter                              ' my writer
        Dim iType As Short
        Dim iDataOffset As Integer

        ' Offset and length must both be non-negative, and their sum must lie inside the loaded
        ' data; CLng stops the sum overflowing, for example 2,000,000,000 + 500,000,000.
        If btIconEntry.BytesInResource < 0 OrElse btIconEntry.ImageOffset < 0 OrElse _
            CLng(btIconEntry.ImageOffset) + CLng(btIconEntry.BytesInResource) > streamIconRead.Length Then
            Throw New InvalidDataException("Icon entry data lies outside the icon file.")
        End If

        byIconData = New Byte(btIconEntry.BytesInResource - 1) {}       ' read my image strip

        msIconGen = New MemoryStream()                                  ' create new stream
        bwStreamWriter = New BinaryWriter(msIconGen)                    ' prepare to write

        iType = 1                                                       ' icon type (icon, cursor)
        ' 6 bytes of header plus one 16-byte entry gives 22.
        iDataOffset = 22                                                ' location of the Image Data (22)

        With bwStreamWriter

            .Write(myIconHeader.Reserved)                               ' write the header
            .Write(myIconHeader.Type)
            ' The third header word is the image count, always 1 here because only one entry
            ' follows.
            .Write(iType)

            .Write(btIconEntry.Width)                                   ' write the IconEntry
            .Write(btIconEntry.Height)
            .Write(btIconEntry.ColorCount)
            .Write(btIconEntry.Reserved)
            .Write(btIconEntry.Planes)
            .Write(btIconEntry.BitCount)
            .Write(btIconEntry.BytesInResource)
            ' The offset is rewritten because the image data now follows directly after the single
            ' entry, not at its place in the source file.
            .Write(iDataOffset)

            ' ImageOffset is an absolute position in the source file.
            streamIconRead.Seek(btIconEntry.ImageOffset, SeekOrigin.Begin)
            streamIconRead.Read(byIconData, 0, btIconEntry.BytesInResource)     ' read my image strip from the stream

            .Write(byIconData)

            .Flush()

        End With

        ' The stream is rewound so the Icon constructor reads from the header onward.
        msIconGen.Seek(0, SeekOrigin.Begin)                                     ' move to the stream start
        csIcon = New Icon(msIconGen, CInt(btIconEntry.Width), CInt(btIconEntry.Height))     ' create the new icon object
        ' Closing the writer also closes msIconGen, so this comes only after the Icon has been
        ' built from it.
        bwStreamWriter.Close()                                                                  ' close the stream

        Return csIcon
    End Function

#End Region

End Class
End Namespace
