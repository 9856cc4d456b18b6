Option Explicit On
Option Strict On

' One site of a URL list in the settings: <site><url/><title/></site>
Public Class URLListEntry
    Public URL As String
    Public Title As String
End Class

Public Module URLLists

    ' Sorts the list in place, by title when byTitle is True, otherwise by URL, ignoring case
    Public Sub URLSort(ByVal list As URLListEntry(), ByVal byTitle As Boolean)
        If byTitle Then
            Array.Sort(list, Function(a, b) String.Compare(a.Title, b.Title, StringComparison.CurrentCultureIgnoreCase))
        Else
            Array.Sort(list, Function(a, b) String.Compare(a.URL, b.URL, StringComparison.CurrentCultureIgnoreCase))
        End If
    End Sub

End Module
