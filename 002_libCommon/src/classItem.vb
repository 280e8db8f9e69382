''' <summary>
''' How copy treats the identity of the copied item. novel: the copy gets a new guid of its own.
''' </summary>
Public Enum enumItemCopyType
    novel
End Enum

''' <summary>
''' An item identified by a guid. Derived items copy and compare their own fields after the base.
''' </summary>
<Serializable>
Public Class classBaseItem

    Public Property guid As Guid = System.Guid.NewGuid()

    Public Overridable Sub assignGuid(guid As Guid)
        Me.guid = guid
    End Sub

    ''' <summary>
    ''' Copies the base fields of baseItem; with novel the copy gets a new guid.
    ''' </summary>
    Public Overridable Sub copy(baseItem As classBaseItem, Optional itemCopyType As enumItemCopyType = enumItemCopyType.novel)
        If itemCopyType = enumItemCopyType.novel Then assignGuid(System.Guid.NewGuid())
    End Sub

    ''' <summary>
    ''' True when both items are of the same type. Identity (the guid) is not compared, so a novel
    ''' copy compares equal to its original.
    ''' </summary>
    Public Overridable Function compareTo(otherItem As classBaseItem) As Boolean
        Return otherItem IsNot Nothing AndAlso otherItem.GetType Is Me.GetType
    End Function

End Class

''' <summary>
''' An item of a file collection: it can be ordered against another item and copied.
''' </summary>
<Serializable>
Public Class classItem
    Inherits classBaseItem

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sort order against another item; the base orders all items alike.
    ''' </summary>
    Public Overridable Function compare(otherItem As classItem) As Integer
        Return 0
    End Function

    Public Overridable Function getCopy() As Object
        Dim item As New classItem()
        item.copy(Me)
        Return item
    End Function

End Class
