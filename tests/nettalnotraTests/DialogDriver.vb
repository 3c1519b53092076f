''' <summary>
''' テスト用: モーダルダイアログの間に開いているフォームを見つけ、指定の操作をする。
''' WinForms の Timer なので、ダイアログのメッセージループの中で動く。
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    ''' <summary>
    ''' Started in the constructor and stopped only by Dispose. Every registered action keeps firing
    ''' every 50 ms for the driver's whole Using block.
    ''' </summary>
    Private WithEvents tmrPoll As New Timer
    Private colActions As New List(Of KeyValuePair(Of Type, Action(Of Form)))

    Public Sub New()
        tmrPoll.Interval = 50
        tmrPoll.Start()
    End Sub

    ''' <summary>
    ''' 見えている T のフォームがある間、ティックごとに action を呼ぶ。
    ''' </summary>
    Public Sub Handle(Of T As Form)(ByVal action As Action(Of T))
        ' The typed action is wrapped so every entry fits Action(Of Form). Matching uses
        ' IsInstanceOfType, so subclasses of T match too, and Handle(Of Form) matches every
        ' visible form.
        colActions.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(frm) action(CType(frm, T))))
    End Sub

    Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPoll.Tick
        ' OpenForms is copied to a list first because actions may close forms, and the live
        ' collection must not change while it is enumerated.
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            For Each kv As KeyValuePair(Of Type, Action(Of Form)) In colActions
                If kv.Key.IsInstanceOfType(frm) AndAlso frm.Visible Then kv.Value.Invoke(frm)
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrPoll.Stop()
        tmrPoll.Dispose()
    End Sub

End Class
