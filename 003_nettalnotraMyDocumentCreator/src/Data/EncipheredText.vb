Option Strict On
Option Explicit On 
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

Namespace Data
Public NotInheritable Class EncipheredText

    Private byteKey(8) As Byte
    Private byteIV(8) As Byte

    ''' <summary>
    ''' Uses the first 8 characters as ASCII bytes for both the key and the IV. Shorter strings
    ''' throw, and longer ones are truncated.
    ''' </summary>
    Public Sub New(ByVal keyString As String)
        If (keyString.Length < 8) Then
            Throw New Exception("KEY と IV の長さが不正です")
        End If

        byteKey = ASCIIEncoding.ASCII.GetBytes(keyString.Substring(0, 8))
        byteIV = byteKey
    End Sub

    ''' <summary>
    ''' Applies the same 8-character rule to the key and the IV separately.
    ''' </summary>
    Public Sub New(ByVal keyString As String, ByVal ivString As String)
        If (keyString.Length < 8) Or (ivString.Length < 8) Then
            Throw New Exception("KEY と IV の長さが不正です")
        End If

        byteKey = ASCIIEncoding.ASCII.GetBytes(keyString.Substring(0, 8))
        byteIV = ASCIIEncoding.ASCII.GetBytes(ivString.Substring(0, 8))
    End Sub

    ''' <summary>
    ''' The arrays are kept as passed, not copied, and each must be exactly 8 bytes, the DES key and
    ''' block size.
    ''' </summary>
    Public Sub New(ByVal key As Byte(), ByVal iv As Byte())
        If (Not (key.Length = 8) Or Not (iv.Length = 8)) Then
            Throw New Exception("KEY と IV の長さが不正です")
        End If

        byteKey = key
        byteIV = iv
    End Sub

    ''' <summary>
    ''' The text is encoded as UTF-8, DES-encrypted with the provider's default CBC mode and PKCS7
    ''' padding, and returned as Base64. For example, "abc" pads to one 8-byte block and gives 12
    ''' Base64 characters.
    ''' </summary>
    Public Function GetEnciphered(ByVal text As String) As String
        'Encrypt
        Dim encstream As New IO.MemoryStream()
        Dim desEncrypt As New DESCryptoServiceProvider()
        desEncrypt.Key = byteKey
        desEncrypt.IV = byteIV
        Dim desEncryptor As ICryptoTransform = desEncrypt.CreateEncryptor()
        Dim csEncrypt As New CryptoStream(encstream, desEncryptor, CryptoStreamMode.Write)
        Dim wsEncrypt As New IO.StreamWriter(csEncrypt, System.Text.Encoding.UTF8)

        wsEncrypt.Write(text)
        wsEncrypt.Flush()
        ' Flush pushes the buffered text into the CryptoStream, and FlushFinalBlock writes the
        ' padded last block; without it the output would be cut short.
        csEncrypt.FlushFinalBlock()

        Return Convert.ToBase64String(encstream.ToArray())
    End Function

    ''' <summary>
    ''' Reverses GetEnciphered and needs the same key and IV. Input that is not valid Base64 makes
    ''' FromBase64String throw.
    ''' </summary>
    Public Function GetDeciphered(ByVal enciphered As String) As String
        Dim tMem As MemoryStream = New System.IO.MemoryStream()
        Dim tCry As DESCryptoServiceProvider = New DESCryptoServiceProvider()
        tCry.Key = byteKey
        tCry.IV = byteIV
        tMem = New MemoryStream(Convert.FromBase64String(enciphered))

        Dim tDecryptor As ICryptoTransform = tCry.CreateDecryptor()
        Dim tcs As CryptoStream = New CryptoStream(tMem, tDecryptor, CryptoStreamMode.Read)
        Dim tsr As StreamReader = New StreamReader(tcs, Encoding.UTF8)

        Return tsr.ReadToEnd()
    End Function
End Class
End Namespace
