''' <summary>
''' Collection of glossary entries; getGlossaryExplanation returns the explanation of the first
''' entry that getEntries finds for the term.
''' </summary>
<Serializable>
Public Class classGlossary
    Inherits classFileCollection(Of classGlossaryEntry)


#Region "retrieval"
    Public Function getGlossaryExplanation(term As String) As String
        Dim entries = getEntries(term)
        Return entries(0).explanation
    End Function

#End Region

End Class
