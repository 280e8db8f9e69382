''' <summary>
''' Abstract FlexReport recordset whose fields are the properties of the type given to the
''' constructor. A single integer cursor marks the current record: the Move methods and SetBookmark
''' change it and then call the derived setCurrent. GetFieldValue looks up the property by field
''' index and asks the derived getValue for its value. Count, EOF and the move guards all depend on
''' _count, which this class reads but never sets.
''' </summary>
Public MustInherit Class classFRRecordset : Implements C1.Win.FlexReport.IC1FlexReportRecordset
    Private t As Type
    Public _count As Integer
    Public cursor As Integer = 0
    Enum enumLocation : [first] : last : previous : [next] : End Enum
    ''' <summary>
    ''' Built once from the type in the constructor; a field index passed to GetFieldValue is a
    ''' position in this array.
    ''' </summary>
    Private propertyNames() As String

    Sub New(t As Type)
        Me.t = t
        propertyNames = getPropertyNames(t)
    End Sub

    Public Sub goToLocation(loc As enumLocation)
        ' With no records every move is ignored and setCurrent is not called.
        If Me._count = 0 Then
            Exit Sub
        End If

        Select Case loc
            Case enumLocation.[first]
                cursor = 0
                setCurrent()
            Case enumLocation.last
                cursor = Me.Count - 1
                setCurrent()
            Case enumLocation.previous
                cursor -= 1
                setCurrent()
            ' No upper bound is checked: moving past the last record sets cursor to Count, which
            ' EOF then reports. With 3 records, MoveNext from cursor 2 gives 3, and EOF is true
            ' since 3 >= 3.
            Case enumLocation.next
                cursor += 1
                setCurrent()
        End Select
    End Sub
    Public ReadOnly Property Count As Integer Implements C1.Win.FlexReport.IC1FlexReportRecordset.Count
        Get
            Return _count
        End Get
    End Property

    Public Sub MoveFirst() Implements C1.Win.FlexReport.IC1FlexReportRecordset.MoveFirst
        goToLocation(enumLocation.first)
    End Sub
    Public Sub MoveLast() Implements C1.Win.FlexReport.IC1FlexReportRecordset.MoveLast
        goToLocation(enumLocation.last)
    End Sub
    Public Sub MovePrevious() Implements C1.Win.FlexReport.IC1FlexReportRecordset.MovePrevious
        goToLocation(enumLocation.previous)
    End Sub
    Public Sub MoveNext() Implements C1.Win.FlexReport.IC1FlexReportRecordset.MoveNext
        goToLocation(enumLocation.next)
    End Sub
    Public Sub SetBookmark(bkmk As Integer) Implements C1.Win.FlexReport.IC1FlexReportRecordset.SetBookmark
        ' The bookmark is used directly as the cursor position, with no range check.
        cursor = bkmk
        setCurrent()
    End Sub
    Public Function GetFieldNames() As String() Implements C1.Win.FlexReport.IC1FlexReportRecordset.GetFieldNames
        Return propertyNames
    End Function

    Public Function GetFieldTypes() As Type() Implements C1.Win.FlexReport.IC1FlexReportRecordset.GetFieldTypes
        ' Recomputed from the type on every call, while the names are cached at construction.
        Return getPropertyTypes(t)
    End Function

    Public Function GetFieldValue(fieldIndex As Integer) As Object Implements C1.Win.FlexReport.IC1FlexReportRecordset.GetFieldValue
        'make sure there are records to apply values to
        If Me._count = 0 OrElse Me.EOF Then
            Return Nothing
        End If

        Dim pi As Reflection.PropertyInfo = t.GetProperty(propertyNames(fieldIndex))

        'get value depends on Friend, so can't ready entirely from this level
        Return getValue(pi)
    End Function


    Public MustOverride Sub setCurrent()
    Public MustOverride Function getValue(pi As Reflection.PropertyInfo) As Object
    Public Function BOF() As Boolean Implements C1.Win.FlexReport.IC1FlexReportRecordset.BOF
        ' True only at cursor 0.
        If cursor = 0 Then
            BOF = True
        Else
            BOF = False
        End If
    End Function
    Public Function EOF() As Boolean Implements C1.Win.FlexReport.IC1FlexReportRecordset.EOF
        If cursor >= Me.Count Then
            EOF = True
        Else
            EOF = False
        End If
    End Function
    Public Function GetBookmark() As Integer Implements C1.Win.FlexReport.IC1FlexReportRecordset.GetBookmark
        GetBookmark = cursor
    End Function
End Class
