Imports net.talnotra.ThemeControl

Public Class ThemeControlTests

    <Fact>
    Public Sub ThemedButtonPaintsThroughItsClassicPathWithoutUxtheme()
        Assert.False(New ThemeControlPaint().ThemeSupported)

        Using frm As New Form(), btn As New ThemeButton()
            btn.Text = "OK"
            btn.Size = New Size(80, 30)
            btn.BackColor = Color.White
            frm.Controls.Add(btn)
            frm.Show()
            Using bmp As New Bitmap(80, 30)
                btn.DrawToBitmap(bmp, New Rectangle(0, 0, 80, 30))
                ' クラシックの枠線が描かれている
                Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(79, 29).ToArgb())
                ' ボタン面はクラシックのコントロール色で塗られる
                Assert.Equal(SystemColors.Control.ToArgb(), bmp.GetPixel(10, 5).ToArgb())
            End Using
        End Using
    End Sub

End Class
