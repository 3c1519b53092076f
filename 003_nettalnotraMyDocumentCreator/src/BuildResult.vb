''' <summary>
''' Groups error messages per item, creating each item's list on first use; AddError never sets
''' BuildError.
''' </summary>
Public Class BuildResult
    Public BuildError As Boolean = False

    Public Errors As New Hashtable()

    Public Sub AddError(ByVal item As Object, ByVal text As String)
        If (Not Errors.ContainsKey(item)) Then
            Errors.Add(item, New ArrayList())
        End If
        CType(Errors(item), ArrayList).Add(text)
    End Sub
End Class
