' Finds, in one pass, the element of a sequence whose selector key compares greatest.
Imports System.Runtime.CompilerServices

Public Module ExtensionMethods

    <Extension()>
    Public Function MaxElement(Of TElement, TData As IComparable(Of TData))(source As IEnumerable(Of TElement), selector As Func(Of TElement, TData)) As TElement

        If source Is Nothing Then Throw New ArgumentNullException("source")
        If selector Is Nothing Then Throw New ArgumentNullException("selector")

        Dim first As Boolean = True
        Dim largestElement As TElement = Nothing
        Dim maxData As TData = Nothing

        For Each element In source
            Dim value As TData = selector(element)
            ' The first element is always taken, so maxData starts from a real key. Only a
            ' strictly greater key replaces it, so on ties the earlier element wins.
            If first OrElse value.CompareTo(maxData) > 0 Then
                first = False
                maxData = value
                largestElement = element
            End If
        Next

        ' An empty source returns the default value of TElement and does not throw.
        Return largestElement

    End Function

End Module
