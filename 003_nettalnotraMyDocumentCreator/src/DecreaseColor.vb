Option Explicit On

Public Class DecreaseColor

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Tries levels 2 to 40 and returns the first quantized image with fewer than 240 distinct
    ''' colors. If no level gets there, the level-40 image is returned.
    ''' </summary>
    Public Function ToColor256(ByRef full As Bitmap) As Bitmap

        Const conMinLevel As Integer = 2
        Const conMaxLevel As Integer = 40
        Const conMaxColor As Integer = 240

        For i As Integer = conMinLevel To conMaxLevel
            Dim colornumber As Integer

            ' 色が多すぎた前の段の画像は捨てる
            If ToColor256 IsNot Nothing Then ToColor256.Dispose()
            ' colornumber receives the palette size for this level through the ByRef parameter.
            ToColor256 = DecreaseColorInLevel(full, i, colornumber)

            If (colornumber < conMaxColor) Then
                Exit For
            End If
        Next i
    End Function

    ''' <summary>
    ''' Snaps each channel down to a multiple of level; for example, red 203 at level 10 becomes 10
    ''' * 20 = 200. The distinct results are counted in palette by linear search, and that count is
    ''' returned through colorcount.
    ''' </summary>
    Private Function DecreaseColorInLevel(ByRef full As Bitmap, ByVal level As Integer, ByRef colorcount As Integer) As Bitmap

        Dim decreased As New Bitmap(full.Width, full.Height)

        Using target As New BitmapBits(decreased)
            Using source As New BitmapBits(full)
                Dim palette As New ArrayList()
                Dim frequency As New ArrayList()

                For j As Integer = 0 To full.Width - 1
                    For k As Integer = 0 To full.Height - 1
                        Dim pixel As Color = source.Data(j, k)
                        ' Only pixels with alpha above 164 are written, and they are made fully
                        ' opaque. The other pixels are left as the new bitmap had them and are not
                        ' counted in colorcount.
                        If (pixel.A > 164) Then
                            pixel = Color.FromArgb(255, level * (pixel.R \ level), level * (pixel.G \ level), level * (pixel.B \ level))
                            Dim enmColor As IEnumerator = palette.GetEnumerator()
                            Dim count As Integer = 0
                            Dim blnFound As Boolean = False
                            While enmColor.MoveNext()
                                Dim current As Color = CType(enmColor.Current, Color)

                                If pixel.Equals(current) Then
                                    frequency(count) = frequency(count) + 1
                                    blnFound = True
                                    target.Data(j, k) = pixel
                                    Exit While
                                End If
                                count += 1
                            End While
                            If (Not blnFound) Then
                                palette.Add(pixel)
                                frequency.Add(1)
                                target.Data(j, k) = pixel
                            End If
                        End If

                    Next k
                Next j

                colorcount = palette.Count
            End Using
        End Using

        Return decreased
    End Function

End Class
