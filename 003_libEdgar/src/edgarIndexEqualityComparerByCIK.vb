''' <summary>
''' Compares index entries by cik alone, so Distinct with this comparer keeps the first entry for
''' each CIK. Two entries are equal when they are the same reference, or when both are non-null and
''' their cik values are equal. The hash comes from cik, and is 0 for a null entry or a null cik.
''' </summary>
Public Class edgarIndexEqualityComparerByCIK
    Implements IEqualityComparer(Of classEdgarIndexEntry)
    'this class is used to enable distinct test by CIK. default comparaer tests all prpoerties

    Private Function Equals1(x As classEdgarIndexEntry, y As classEdgarIndexEntry) As Boolean Implements IEqualityComparer(Of classEdgarIndexEntry).Equals


        If x Is y Then
            Return True
        End If

        If x Is Nothing OrElse y Is Nothing Then
            Return False
        End If

        Return x.cik = y.cik
    End Function

    Private Function GetHashCode1(edgarIndexEntry As classEdgarIndexEntry) As Integer Implements IEqualityComparer(Of classEdgarIndexEntry).GetHashCode
        If edgarIndexEntry Is Nothing Then
            Return 0
        End If

        Return If(edgarIndexEntry.cik Is Nothing, 0, edgarIndexEntry.cik.GetHashCode)
    End Function
End Class
