Imports net.talnotra.ThemeControl

Public Class ThemeControlTests

    <Fact>
    Public Sub ThemedButtonPaintsThroughItsClassicPathWithoutUxtheme()
        ' The classic drawing path is only exercised when theme support is reported as absent, so
        ' this precondition is asserted first and the test fails loudly instead of quietly
        ' checking the themed path.
        Assert.False(New ThemeControlPaint().ThemeSupported)

        ' The button is put on a shown form before DrawToBitmap so that it has a handle and paints
        ' the way it would on screen.
        Using frm As New Form(), btn As New ThemeButton()
            btn.Text = "OK"
            btn.Size = New Size(80, 30)
            btn.BackColor = Color.White
            frm.Controls.Add(btn)
            frm.Show()
            Using bmp As New Bitmap(80, 30)
                ' Pixel (79, 29) is the bottom-right corner of the 80x30 area, where a border
                ' would land. Pixel (10, 5) lies inside the face, away from the edge.
                btn.DrawToBitmap(bmp, New Rectangle(0, 0, 80, 30))
                ' クラシックの枠線が描かれている
                Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(79, 29).ToArgb())
                ' ボタン面はクラシックのコントロール色で塗られる
                Assert.Equal(SystemColors.Control.ToArgb(), bmp.GetPixel(10, 5).ToArgb())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The caller owns the returned bitmap. The white background makes any pixel the draw action
    ''' touches show up as a difference.
    ''' </summary>
    Private Shared Function Drawn(ByVal draw As Action(Of Graphics)) As Bitmap
        Dim bmp As New Bitmap(200, 60)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            draw(g)
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub ClassicGlyphsShowCheckedAndDisabledTogether()
        ' 状態の値: 5 = CheckedNormal、8 = CheckedDisabled（003 と 004 で同じ）
        For Each paint As Object In New Object() {New ThemeControlPaint(), New net.talnotra.MyDocumentCreator.ThemeControl.ThemeControlPaint()}
            For Each strMethod As String In New String() {"DrawClassicCheckBox", "DrawClassicRadioButton"}
                ' CallByName finds the method by name at run time and passes the Graphics, a 20x20
                ' rectangle and the state value in that order.
                Dim bmpNormal As Bitmap = Drawn(Sub(g) CallByName(paint, strMethod, CallType.Method, g, New Rectangle(0, 0, 20, 20), 5))
                Dim bmpDisabled As Bitmap = Drawn(Sub(g) CallByName(paint, strMethod, CallType.Method, g, New Rectangle(0, 0, 20, 20), 8))
                Dim blnDiffers As Boolean = False
                ' Only the 20x20 area given to the draw call is compared. One differing pixel is
                ' enough, so the test shows that the disabled state changes the glyph, not how it
                ' changes it.
                For x As Integer = 0 To 19
                    For y As Integer = 0 To 19
                        If bmpNormal.GetPixel(x, y) <> bmpDisabled.GetPixel(x, y) Then blnDiffers = True
                    Next
                Next
                Assert.True(blnDiffers, strMethod)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ClassicGroupBoxCaptionIsDrawnInTheGivenFont()
        ' Font(FontFamily, Single) measures in points, so a 24-point caption is taller than 20
        ' pixels at common screen resolutions.
        Using fnt As New Font(SystemFonts.DefaultFont.FontFamily, 24)
            Dim paint As New net.talnotra.MyDocumentCreator.ThemeControl.ThemeControlPaint()
            Dim bmp As Bitmap = Drawn(Sub(g) paint.DrawClassicGroupBox(g, New Rectangle(0, 0, 200, 60), text:="見出し", font:=fnt))
            ' 大きな文字は上から 20 ピクセルより下にも描かれる
            Dim blnLow As Boolean = False
            ' A pixel with brightness below 0.5 counts as caption ink in the band from y 20 to 35.
            For x As Integer = 10 To 150
                For y As Integer = 20 To 35
                    If bmp.GetPixel(x, y).GetBrightness() < 0.5 Then blnLow = True
                Next
            Next
            Assert.True(blnLow)
        End Using
    End Sub

    <Fact>
    Public Sub ControlsWithAnImageListButNoImageIndexStillPaint()
        Using imgs As New ImageList(), frm As New Form()
            ' One blank image makes the list non-empty, while no control's ImageIndex is set.
            imgs.Images.Add(New Bitmap(16, 16))
            Dim ctls() As Control = {New ThemeButton(), New ThemeCheckBox(), _
                New net.talnotra.MyDocumentCreator.ThemeControl.ThemeButton(), New net.talnotra.MyDocumentCreator.ThemeControl.ThemeCheckBox(), _
                New net.talnotra.MyDocumentCreator.ThemeControl.ThemeLabel(), New net.talnotra.MyDocumentCreator.ThemeControl.ThemeRadioButton()}
            ' The loop variable is Object because Control has no ImageList property, so ImageList
            ' is assigned through late binding.
            For Each ctl As Object In ctls
                ctl.ImageList = imgs
                ctl.Text = "画像なし"
                frm.Controls.Add(ctl)
            Next
            frm.Show()
            For Each ctl As Control In ctls
                ' Nothing is asserted here. The test passes if drawing every control throws no
                ' exception.
                Using bmp As New Bitmap(ctl.Width, ctl.Height)
                    ctl.DrawToBitmap(bmp, New Rectangle(0, 0, ctl.Width, ctl.Height))
                End Using
            Next
        End Using
    End Sub

End Class
