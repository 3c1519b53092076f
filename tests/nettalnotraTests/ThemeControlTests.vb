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

    <Fact>
    Public Sub ControlsWithAnImageListButNoImageIndexStillPaint()
        Using imgs As New ImageList(), frm As New Form()
            imgs.Images.Add(New Bitmap(16, 16))
            Dim ctls() As Control = {New ThemeButton(), New ThemeCheckBox(), _
                New net.talnotra.MyDocumentCreator.ThemeControl.ThemeButton(), New net.talnotra.MyDocumentCreator.ThemeControl.ThemeCheckBox(), _
                New net.talnotra.MyDocumentCreator.ThemeControl.ThemeLabel(), New net.talnotra.MyDocumentCreator.ThemeControl.ThemeRadioButton()}
            For Each ctl As Object In ctls
                ctl.ImageList = imgs
                ctl.Text = "画像なし"
                frm.Controls.Add(ctl)
            Next
            frm.Show()
            For Each ctl As Control In ctls
                Using bmp As New Bitmap(ctl.Width, ctl.Height)
                    ctl.DrawToBitmap(bmp, New Rectangle(0, 0, ctl.Width, ctl.Height))
                End Using
            Next
        End Using
    End Sub

End Class
