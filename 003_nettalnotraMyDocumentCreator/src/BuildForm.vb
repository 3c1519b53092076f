''' <summary>
''' Shows the progress of an IconBuilder run over one project and holds its BuildResult once the
''' builder raises Done. Loading the form starts the build, and the Cancel button forwards to the
''' builder. The builder's MessageChanged, ProgressChanged and Done events drive the label, the
''' progress bar and closing. Each UI update goes through a helper that calls itself again on the
''' form's thread through Invoke when InvokeRequired is true, so the events may arrive from any
''' thread. Result stays Nothing until Done fires.
''' </summary>
Public Class BuildForm

    Private myProject As Project
    Private WithEvents myBuilder As IconBuilder

    Public Result As BuildResult

    Public Sub New(ByRef project As Project)
        MyBase.New()

        InitializeComponent()

        myProject = project

        myBuilder = New IconBuilder()
    End Sub

    Private Sub BuildForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myBuilder.Build(myProject)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        myBuilder.Cancel()
    End Sub

    Private Sub myBuilder_Done() Handles myBuilder.Done
        Me.Result = myBuilder.Result
        ' A failed build always closes the form. A successful one closes only when auto-close is
        ' ticked; otherwise the form stays open with the finished caption and button text.
        If Me.Result.BuildError Then
            CloseMe()
        Else
            If chkAutoClose.Checked Then
                CloseMe()
            Else
                RefreshFinish()
            End If
        End If
    End Sub

    Private Delegate Sub CloseMeDelegate()
    Private Sub CloseMe()
        If (Me.InvokeRequired) Then
            Dim _delegate As New CloseMeDelegate(AddressOf CloseMe)
            Me.Invoke(_delegate)
        Else
            Me.Close()
        End If
    End Sub

    Private Delegate Sub RefreshFinishDelegate()
    Private Sub RefreshFinish()
        If (Me.InvokeRequired) Then
            Dim _delegate As New RefreshFinishDelegate(AddressOf RefreshFinish)
            Me.Invoke(_delegate)
        Else
            Me.Text = "ビルド完了"
            Me.btnCancel.Text = "完了(&D)"
        End If
    End Sub

    Private Sub myBuilder_MessageChanged(ByVal text As String) Handles myBuilder.MessageChanged
        RefreshMessage(text)
    End Sub

    Private Delegate Sub RefreshMessageDelegate(ByVal text As String)
    Private Sub RefreshMessage(ByVal text As String)
        If (Me.InvokeRequired) Then
            Dim _delegate As New RefreshMessageDelegate(AddressOf RefreshMessage)
            Dim args() As Object = {text}
            Me.Invoke(_delegate, args)
        Else
            lblInfo.Text = text
        End If
    End Sub

    Private Sub myBuilder_ProgressChanged(ByVal value As Integer, ByVal max As Integer) Handles myBuilder.ProgressChanged
        RefreshProgressValue(value, max)
    End Sub

    Private Delegate Sub RefreshProgressValueDelegate(ByVal value As Integer, ByVal max As Integer)
    Private Sub RefreshProgressValue(ByVal value As Integer, ByVal max As Integer)
        If (Me.InvokeRequired) Then
            Dim _delegate As New RefreshProgressValueDelegate(AddressOf RefreshProgressValue)
            Dim args() As Object = {value, max}
            Me.Invoke(_delegate, args)
        Else
            With myProgressBar
                ' Maximum is set first so that a value above the old maximum is accepted. With an
                ' old maximum of 10, value 15 of 20 would be rejected if Value were assigned
                ' before Maximum.
                .Maximum = max
                .Value = value
            End With
        End If
    End Sub
End Class
