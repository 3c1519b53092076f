Imports net.talnotra.MyDocumentCreator

Public Class DialogTests

    <Fact>
    Public Sub EachDialogOpensWithItsResources()
        ' Each dialog is shown and pumped once before its icon is checked. For VersionForm the
        ' picture image is checked as well.
        For Each frm As Form In New Form() {New BuildErrorForm(), New HowToBuildForm(), New RegisterLicenseForm(), New VersionForm()}
            frm.Show()
            Application.DoEvents()
            Assert.NotNull(frm.Icon)
            If TypeOf frm Is VersionForm Then Assert.NotNull(CType(frm, VersionForm).PictureBox1.Image)
            frm.Close()
        Next
        ' BuildForm は開くとビルドを始め、レイヤがないのでエラーで自分で閉じる
        Using frmBuild As New BuildForm(New Project)
            ' ShowDialog returns only once the form has closed itself. Result then has to report
            ' the build error.
            frmBuild.ShowDialog()
            Assert.NotNull(frmBuild.Icon)
            Assert.True(frmBuild.Result.BuildError)
        End Using
    End Sub

    <Fact>
    Public Sub RegistrationIsRefusedAndTheVersionDialogShowsTheTrial()
        Using frmMain As New MainForm()
            ' Registration with these values must be refused and must leave LicenseRegistered
            ' False.
            Assert.False(frmMain.RegisterLicense("ID-1", "山田", "0000-0000"))
            Assert.False(frmMain.LicenseRegistered)

            ' バージョン情報 → 登録 → 名前なしで OK → 拒否のメッセージを閉じる → 各ダイアログを閉じる。
            ' ボタンはタイマーの外（BeginInvoke）で押し、ティックを次のモーダルダイアログの前に終える。
            Dim strLicense As String = Nothing
            ' intStep is a small state machine. A branch acts only when its form is visible at the
            ' expected step, so repeated ticks on the same form do nothing until the step
            ' advances.
            Dim intStep As Integer = 0
            Using driver As New DialogDriver()
                driver.Handle(Of Form)(Sub(frm)
                                           If intStep = 0 AndAlso TypeOf frm Is VersionForm Then
                                               intStep = 1
                                               frm.BeginInvoke(New MethodInvoker(AddressOf CType(frm, VersionForm).btnLicense.PerformClick))
                                           ElseIf intStep = 1 AndAlso TypeOf frm Is RegisterLicenseForm Then
                                               intStep = 2
                                               frm.BeginInvoke(New MethodInvoker(AddressOf CType(frm, RegisterLicenseForm).btnOK.PerformClick))
                                           ElseIf intStep = 2 AndAlso frm.GetType().DeclaringType Is GetType(MessageBox) Then
                                               intStep = 3
                                               frm.Close()
                                           ElseIf intStep = 3 AndAlso TypeOf frm Is RegisterLicenseForm Then
                                               intStep = 4
                                               frm.Close()
                                           ElseIf intStep = 4 AndAlso TypeOf frm Is VersionForm Then
                                               intStep = 5
                                               ' The label is read after the refused registration
                                               ' and before closing, to capture the trial text it
                                               ' then shows.
                                               strLicense = CType(frm, VersionForm).lblLicense.Text
                                               frm.Close()
                                           End If
                                       End Sub)
                ' ShowVersion stays in its modal loop until the driver has walked through all five
                ' steps and closed the version form.
                frmMain.ShowVersion()
            End Using
            ' A value of 5 proves that every step ran, in order.
            Assert.Equal(5, intStep)
            Assert.Equal("この製品は 試用期間中 です。ライセンス登録よろしくお願いします", strLicense)
            ' 閉じたダイアログとメッセージボックスの後始末が終了処理のスレッドで落ちないこと
            For intCount As Integer = 1 To 2
                ' Two rounds are run, because objects finalized in the first round may only become
                ' collectable in the second.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub HowToBuildKeepsLicensedOptionsLockedWhileUnlicensed()
        Using frm As New HowToBuildForm()
            ' The licensed options are set before the lock is applied. The test expects the lock
            ' to override them: PNG off, 256 colours on and the PNG checkbox disabled.
            frm.PngIcon = True
            frm.VistaPng = True
            frm.Color256 = False
            frm.LicenseRegistered = False
            Assert.False(frm.PngIcon)
            Assert.False(frm.VistaPng)
            Assert.True(frm.Color256)
            Assert.False(frm.chkPngIcon.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub MainFormBoundsGoBackToSettingsAndComeBackAtStart()
        Dim rect As New Rectangle(40, 30, 700, 500)
        Using frmMain As New MainForm()
            frmMain.Show()
            ' The second MainForm must open with this size, so closing the first one has to have
            ' stored its bounds.
            frmMain.Bounds = rect
            frmMain.Close()
        End Using
        Using frmMain As New MainForm()
            frmMain.Show()
            Assert.Equal(rect.Size, frmMain.Bounds.Size)
            frmMain.Close()
        End Using
    End Sub

End Class
