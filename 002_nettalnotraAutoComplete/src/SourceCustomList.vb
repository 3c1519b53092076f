' Feeds a managed string array to the shell autocomplete object as a COM string enumerator. A
' cursor is advanced by Next and Skip and set back to zero by Reset.
Imports System.Runtime.InteropServices

<ComVisible(True), GuidAttribute("C5D051E1-B004-4163-A9FE-13526AE0537E")> _
Public Class SourceCustomList
    Implements System.Runtime.InteropServices.UCOMIEnumString

    Friend strStringList As String()
    Protected intCurrentPosition As Integer

    ''' <summary>
    ''' The clone shares the same array and starts at the same cursor, then moves on its own.
    ''' </summary>
    Public Sub Clone(ByRef ppenum As System.Runtime.InteropServices.UCOMIEnumString) Implements System.Runtime.InteropServices.UCOMIEnumString.Clone
        Dim newI As New SourceCustomList
        newI.intCurrentPosition = intCurrentPosition
        newI.strStringList = strStringList
        ppenum = newI
    End Sub

    Public Function [Next](ByVal celt As Integer, ByVal rgelt() As String, ByRef pceltFetched As Integer) As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Next
        pceltFetched = 0
        ' Copies until the list runs out or celt strings are fetched. With 3 strings, the cursor
        ' at 2 and celt 4, one string is copied and 1 is returned instead of 0.
        While (intCurrentPosition <= strStringList.Length - 1) And (pceltFetched < celt)
            rgelt(pceltFetched) = strStringList(intCurrentPosition)
            intCurrentPosition = intCurrentPosition + 1
            pceltFetched = pceltFetched + 1
        End While
        If pceltFetched = celt Then
            Return 0
        Else
            Return 1
        End If
    End Function

    Public Function Reset() As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Reset
        intCurrentPosition = 0
        Return 0
    End Function

    Public Function Skip(ByVal celt As Integer) As Integer Implements System.Runtime.InteropServices.UCOMIEnumString.Skip
        ' With 3 strings, Skip(2) from 0 leaves the cursor at 2 and returns 0, while Skip(3) moves
        ' past the end and returns 1.
        intCurrentPosition = intCurrentPosition + celt
        If intCurrentPosition <= strStringList.Length - 1 Then
            Return 0
        Else
            Return 1
        End If
    End Function

    Public Sub SetList(ByVal list As String())
        strStringList = list
    End Sub

End Class
