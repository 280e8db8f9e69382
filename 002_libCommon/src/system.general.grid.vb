Imports System.Timers

Partial Public Class classIndexer
    Implements IComparable(Of classIndexer)

    Public Property primaryFieldIndex As Integer 'using a zero based indexing system, -1 means that this primary index does not exist
    Public Property primarySortAsc As Boolean = True

    Public Property secondaryFieldIndex As Integer
    Public Property secondarySortAsc As Boolean = True

    'this sort is the OLD guid about which you are trying to sort
    Public myIndexedItemsOldGuids As New Generic.List(Of Guid)

    Public mySortedClones As New SortedList(Of classIndexer, classIndexer)

    Public Structure structIndexerCell
        Public primaryFieldIndex As Integer
        Public primarySortAsc As Boolean

        Public secondaryFieldIndex As Integer
        Public secondarySortAsc As Boolean

        Public indexedItemOldGuid As Guid

        Public Sub New(iPrimaryFieldIndex As Integer, bPrimaryFieldIndexAdc As Boolean, iSecondaryFieldIndex As Integer, bSecondaryFieldIndexAsc As Boolean, gOldGuid As Guid)
            primaryFieldIndex = iPrimaryFieldIndex
            primarySortAsc = bPrimaryFieldIndexAdc

            secondaryFieldIndex = iSecondaryFieldIndex
            secondarySortAsc = bSecondaryFieldIndexAsc

            indexedItemOldGuid = gOldGuid
        End Sub

        Public Function compare(pair As structIndexerCell) As Integer
            '-------------------------------------------------------------------------------------------------------------------
            'compares the indexer rather than the sort. Counts items sorted in first, then fieldid then ascending then guid 
            Return 0
        End Function
    End Structure

#Region "constructor"

    ''' <summary>
    ''' Despite the name, these are ordinary methods, not constructors. A new classIndexer has both
    ''' field indexes at 0 until one of them is called.
    ''' </summary>
    Public Sub Indexer(iPrimaryFieldIndex As Integer, iSecondaryFieldIndex As Integer)
        '-------------------------------------------------------------------------------------------------------------------
        'one field for every object whose name is not null
        primaryFieldIndex = iPrimaryFieldIndex
        secondaryFieldIndex = iSecondaryFieldIndex

        primarySortAsc = True
        secondarySortAsc = True
    End Sub

    Public Sub Indexer(iPrimaryFieldIndex As Integer, bPrimaryFieldIndexAsc As Boolean, iSecondaryFieldIndex As Integer, bSecondaryFieldIndexAsc As Boolean)
        '-------------------------------------------------------------------------------------------------------------------
        'one field for every object whose name is not null
        primaryFieldIndex = iPrimaryFieldIndex
        secondaryFieldIndex = iSecondaryFieldIndex

        primarySortAsc = bPrimaryFieldIndexAsc
        secondarySortAsc = bSecondaryFieldIndexAsc
    End Sub

    ''' <summary>
    ''' Copies only the four sort settings. The guid list and the sorted clones are not copied.
    ''' </summary>
    Public Sub Indexer(oIndexer As classIndexer)
        '-------------------------------------------------------------------------------------------------------------------
        'one field for every object whose name is not null
        indexerCopy(oIndexer)
    End Sub
#End Region

    Public Sub indexerCopy(oIndexer As classIndexer)
        primaryFieldIndex = oIndexer.primaryFieldIndex
        secondaryFieldIndex = oIndexer.secondaryFieldIndex

        primarySortAsc = oIndexer.primarySortAsc
        secondarySortAsc = oIndexer.secondarySortAsc
    End Sub

    ''' <summary>
    ''' index must be within myIndexedItemsOldGuids. The current sort settings are copied into the
    ''' cell.
    ''' </summary>
    Public Function getIndexedItem(index As Integer) As structIndexerCell
        Return New structIndexerCell(primaryFieldIndex, primarySortAsc, secondaryFieldIndex, secondarySortAsc, myIndexedItemsOldGuids(index))
    End Function

    ''' <summary>
    ''' Compares the sort settings only. The guid lists are ignored.
    ''' </summary>
    Public Function objectEqual(obj As classIndexer) As Boolean
        '-------------------------------------------------------------------------------------------------------------------
        'returns true only when both indexers are exactly alike
        Return (primaryFieldIndex = obj.primaryFieldIndex) AndAlso (primarySortAsc = obj.primarySortAsc) AndAlso (secondaryFieldIndex = obj.secondaryFieldIndex) AndAlso (secondarySortAsc = obj.secondarySortAsc)
    End Function

    ''' <summary>
    ''' A match on either the primary or the secondary field gives 0. Otherwise the primary indexes
    ''' alone decide the order.
    ''' </summary>
    Public Function compareSpecial(pair As structIndexerCell) As Integer
        '-------------------------------------------------------------------------------------------------------------------
        'returns 0 when field id matches regardless of sort
        If primaryFieldIndex = pair.primaryFieldIndex Then Return 0
        If secondaryFieldIndex = pair.secondaryFieldIndex Then Return 0

        If primaryFieldIndex > pair.primaryFieldIndex Then
            Return 1
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Primary settings are compared first, unless this indexer has no primary field, and then the
    ''' secondary settings. A field set to NO_FIELD_INDEX on this side is skipped.
    ''' </summary>
    Public Function compare(other As classIndexer) As Integer
        '-------------------------------------------------------------------------------------------------------------------
        'counts items sorted in first, then fieldid then ascending then guid 
        '-------------------------------------------------------------------------------------------------------------------
        If primaryFieldIndex <> classSort.NO_FIELD_INDEX Then 'only test a primary field if that is the primary sort field
            'order items based on {primary field, primary order, secondaryfield, secondary order}
            If primaryFieldIndex <> other.primaryFieldIndex Then Return primaryFieldIndex.CompareTo(other.primaryFieldIndex)
            ' Boolean.CompareTo puts False before True, so for the same field a descending sort
            ' orders before an ascending one.
            If primarySortAsc <> other.primarySortAsc Then Return primarySortAsc.CompareTo(other.primarySortAsc)
        End If

        If secondaryFieldIndex <> classSort.NO_FIELD_INDEX Then
            'second order items based on {secondaryfield, secondary order, primary field, primary order}
            If secondaryFieldIndex <> other.secondaryFieldIndex Then Return secondaryFieldIndex.CompareTo(other.secondaryFieldIndex)
            If secondarySortAsc <> other.secondarySortAsc Then Return secondarySortAsc.CompareTo(other.secondarySortAsc)
        End If

        Return 0

    End Function

    ''' <summary>
    ''' SortedList keys are compared through this method. Two indexers that compare as 0 count as
    ''' the same key, and adding the second one throws.
    ''' </summary>
    Public Function CompareTo(other As classIndexer) As Integer Implements IComparable(Of classIndexer).CompareTo
        Return compare(other)
    End Function

    Public Function isClear() As Boolean
        'true if there aren't any sort field indexes and the sort direction is the default ascending order.
        Return (primaryFieldIndex = classSort.NO_FIELD_INDEX) AndAlso (secondaryFieldIndex = classSort.NO_FIELD_INDEX) AndAlso (primarySortAsc = True) AndAlso (secondarySortAsc = True)
    End Function

End Class
