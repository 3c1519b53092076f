''' <summary>
''' Fills a checkable list with one row per build error message and lets a double-click jump to the
''' tree node that the error belongs to. SetResult must run before double-clicks do anything,
''' because it builds colItemToNode, the row-to-node table that the DoubleClick handler reads. Each
''' error key in the BuildResult is matched to a TreeNode by finding that key among the values of
''' the node-to-property table the caller passes in.
''' </summary>
Public Class BuildErrorForm

    Private colItemToNode As Hashtable

    Public Sub SetResult(ByVal result As BuildResult, ByRef NodeToProperty As Hashtable)
        myListView.Items.Clear()

        colItemToNode = New Hashtable

        Dim enmError As IEnumerator = result.Errors.GetEnumerator()
        Dim linenumber As Integer = 0
        While enmError.MoveNext()
            Dim current As DictionaryEntry = enmError.Current
            Dim item As Object = current.Key
            Dim node As TreeNode = Nothing
            Dim enmNode As IEnumerator = NodeToProperty.GetEnumerator()
            Dim nodename As String = ""
            ' This is a reverse lookup by reference identity (Is), and the first node whose
            ' property object is this error's key wins. If no node matches, the rows show an empty
            ' node name and stay out of colItemToNode.
            While enmNode.MoveNext()
                Dim current2 As DictionaryEntry = enmNode.Current
                If current2.Value Is item Then
                    node = DirectCast(current2.Key, TreeNode)
                    Exit While
                End If
            End While
            If Not node Is Nothing Then
                nodename = node.Text
            End If

            Dim enmText As IEnumerator = CType(current.Value, ArrayList).GetEnumerator()
            While enmText.MoveNext()
                ' Numbering continues across keys, so a key with two messages followed by a key
                ' with one gives rows 1, 2 and 3. The order of keys follows Hashtable enumeration,
                ' which is unspecified.
                linenumber += 1
                Dim lvItem As New ListViewItem(CStr(linenumber))
                lvItem.SubItems.Add(CStr(enmText.Current))
                lvItem.SubItems.Add(nodename)
                lvItem.Checked = True
                myListView.Items.Add(lvItem)
                If Not node Is Nothing Then
                    colItemToNode.Add(lvItem, node)
                End If
            End While
        End While
    End Sub

    Private Sub myListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myListView.DoubleClick
        Try
            ' This throws when nothing is selected, and the empty Catch turns that into a no-op.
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
