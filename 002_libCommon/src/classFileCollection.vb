''' <summary>
''' Items of one kind kept under a key (for a glossary, the term). Several items may share a key.
''' </summary>
<Serializable>
Public Class classFileCollection(Of T As classItem)

    Private dicEntries As New Dictionary(Of String, List(Of T))

    Public Sub add(key As String, item As T)
        Dim entries As List(Of T) = Nothing
        If Not dicEntries.TryGetValue(key, entries) Then
            entries = New List(Of T)
            dicEntries.Add(key, entries)
        End If
        entries.Add(item)
    End Sub

    ''' <summary>
    ''' The items under key, sorted with their compare; an unknown key gives an empty list.
    ''' </summary>
    Public Function getEntries(key As String) As List(Of T)
        Dim entries As List(Of T) = Nothing
        If Not dicEntries.TryGetValue(key, entries) Then Return New List(Of T)
        Dim l As New List(Of T)(entries)
        l.Sort(Function(x, y) x.compare(y))
        Return l
    End Function

End Class
