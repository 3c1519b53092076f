Public Class BuildErrorForm

    Private colItemToNode As Hashtable

    Public Sub SetResult(ByVal result As BuildResult, ByRef NodeToProperty As Hashtable)
        myListView.Items.Clear()

        colItemToNode = New Hashtable

        Dim iteror As IEnumerator = result.Errors.GetEnumerator()
        Dim linenumber As Integer = 0
        While iteror.MoveNext()
            Dim current As DictionaryEntry = iteror.Current
            Dim item As Object = current.Key
            Dim node As TreeNode = Nothing
            Dim iteror2 As IEnumerator = NodeToProperty.GetEnumerator()
            Dim nodename As String = ""
            While iteror2.MoveNext()
                Dim current2 As DictionaryEntry = iteror2.Current
                If current2.Value Is item Then
                    node = DirectCast(current2.Key, TreeNode)
                    Exit While
                End If
            End While
            If Not node Is Nothing Then
                nodename = node.Text
            End If

            Dim iteror3 As IEnumerator = CType(current.Value, ArrayList).GetEnumerator()
            While iteror3.MoveNext()
                linenumber += 1
                Dim _path As String = CStr(linenumber)
                Dim _listview As New ListViewItem(_path)
                _listview.SubItems.Add(CStr(iteror3.Current))
                _listview.SubItems.Add(nodename)
                _listview.Checked = True
                myListView.Items.Add(_listview)
                If Not node Is Nothing Then
                    colItemToNode.Add(_listview, node)
                End If
            End While
        End While
    End Sub

    Private Sub myListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myListView.DoubleClick
        Try
            Dim myItem As ListViewItem = myListView.SelectedItems(0)
            If (Not colItemToNode Is Nothing AndAlso colItemToNode.ContainsKey(myItem)) Then
                Dim node As TreeNode = DirectCast(colItemToNode(myItem), TreeNode)
                node.TreeView.SelectedNode = node
                node.TreeView.Parent.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
