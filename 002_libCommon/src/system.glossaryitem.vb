' Glossary entry holding a term, an explanation and a modification time. Entries sort by term,
' copy and compareTo extend the base item versions with these fields, and assigning a guid stamps
' dateModified with the current local time.
Imports System.ComponentModel

<Serializable>
Public Class classGlossaryEntry
    Inherits classItem

    Public Property dateModified As New Date

    <DisplayName("term")>
    Public Property term As String = "nothing"

    <DisplayName("explanation")>
    Public Property explanation As String = ""

#Region "constructors"
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

    ''' <summary>
    ''' Orders entries by term with culture-sensitive comparison; otherItem must be a glossary entry
    ''' or the cast fails.
    ''' </summary>
    Public Overrides Function compare(otherItem As classItem) As Integer
        Dim o As classGlossaryEntry = otherItem
        Return term.CompareTo(o.term)
    End Function

    Public Overrides Function getCopy() As Object
        Dim item As New classGlossaryEntry()
        item.copy(Me)
        Return item
    End Function

    Public Overrides Sub copy(baseItem As classBaseItem, Optional itemCopyType As enumItemCopyType = enumItemCopyType.novel)
        MyBase.copy(baseItem, itemCopyType)
        Dim item As classGlossaryEntry = baseItem

        dateModified = item.dateModified

        term = item.term
        explanation = item.explanation
    End Sub


    Public Overrides Sub assignGuid(guid As Guid)
        MyBase.assignGuid(guid)
        dateModified = DateTime.Now()
    End Sub

    ''' <summary>
    ''' True only when the base comparison, the term and the explanation all match; dateModified
    ''' plays no part.
    ''' </summary>
    Public Overrides Function compareTo(otherItem As classBaseItem) As Boolean
        'returns true only when both items are identical
        Dim item As classGlossaryEntry = otherItem
        compareTo = MyBase.compareTo(otherItem)
        Return compareTo AndAlso (term = item.term) AndAlso (explanation = item.explanation)
    End Function

End Class
