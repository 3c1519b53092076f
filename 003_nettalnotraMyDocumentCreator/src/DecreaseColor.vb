Option Explicit On
Imports UnsafeBitmapBits.UnsafeBitmapBits

Public Class DecreaseColor

    Public Sub New()

    End Sub

    Public Function ToColor256(ByRef full As Bitmap) As Bitmap

        Const conMinLevel As Integer = 2
        Const conMaxLevel As Integer = 40
        Const conMaxColor As Integer = 240

        For i As Integer = conMinLevel To conMaxLevel
            Dim colornumber As Integer

            ' 色が多すぎた前の段の画像は捨てる
            If ToColor256 IsNot Nothing Then ToColor256.Dispose()
            ToColor256 = DecreaseColorInLevel(full, i, colornumber)

            If (colornumber < conMaxColor) Then
                Exit For
            End If
        Next i
    End Function

    Private Function DecreaseColorInLevel(ByRef full As Bitmap, ByVal level As Integer, ByRef colorcount As Integer) As Bitmap

        Dim decreased As New Bitmap(full.Width, full.Height)

        Using target As New BitmapBits(decreased)
            Using source As New BitmapBits(full)
                Dim memory As New ArrayList()
                Dim extremely As New ArrayList()

                For j As Integer = 0 To full.Width - 1
                    For k As Integer = 0 To full.Height - 1
                        Dim top As Color = source.Data(j, k)
                        If (top.A > 164) Then
                            top = Color.FromArgb(255, level * (top.R \ level), level * (top.G \ level), level * (top.B \ level))
                            Dim iteror As IEnumerator = memory.GetEnumerator()
                            Dim count As Integer = 0
                            Dim flag As Boolean = False
                            While iteror.MoveNext()
                                Dim current As Color = CType(iteror.Current, Color)

                                If top.Equals(current) Then
                                    extremely(count) = extremely(count) + 1
                                    flag = True
                                    target.Data(j, k) = top
                                    Exit While
                                End If
                                count = CInt(CType(count, Integer)) + 1
                            End While
                            If (Not flag) Then
                                memory.Add(CType(top, Object))
                                extremely.Add(1)
                                target.Data(j, k) = top
                            End If
                        End If

                    Next k
                Next j

                colorcount = memory.Count
            End Using
        End Using

        Return decreased
    End Function

End Class
