' Packages an XBRL filing, held as up to six in-memory XDocuments (schema, instance, calculation,
' definition, label and presentation), into a zip stream, and derives an archive name from the
' instance document. toZip calls addZipEntry once per document, and each entry is named by the
' matching fileName property. guessArchiveFileName reads dei facts through the two tryGetFactValue
' overloads. It reads ix:nonNumeric elements when isInlineXBRL is set, and plain dei elements
' otherwise. The file names, the documents and isInlineXBRL should be set before either method is
' called.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq
Imports clXBRL
Imports libCommon.moduleSysGeneral

Public Class classEdgarFiling 'collection of documents that build a filing (package)
    Public Property fileNameSchema As String
    Public Property fileNameFacts As String
    Public Property fileNameCal As String
    Public Property fileNameDef As String
    Public Property fileNameLab As String
    Public Property fileNamePre As String
    Public Property xDocSchema() As XDocument
    Public Property xDocIns() As XDocument
    Public Property xDocCal() As XDocument
    Public Property xDocDef() As XDocument
    Public Property xDocLab() As XDocument
    Public Property xDocPre() As XDocument
    Public Property isInlineXBRL As Boolean
    Public Property archiveFileName As String


    Public Function toZip() As MemoryStream
        'package files into zip

        Dim msZip As New MemoryStream()
        ' leaveOpen True keeps msZip usable after the archive is disposed. Disposing the archive
        ' at End Using writes the zip central directory, so the stream is complete only after this
        ' block ends.
        Using zipArchive As New ZipArchive(msZip, ZipArchiveMode.Create, True)
            addZipEntry(zipArchive, fileNameSchema, xDocSchema)
            addZipEntry(zipArchive, fileNameFacts, xDocIns)
            addZipEntry(zipArchive, fileNameCal, xDocCal)
            addZipEntry(zipArchive, fileNameDef, xDocDef)
            addZipEntry(zipArchive, fileNameLab, xDocLab)
            addZipEntry(zipArchive, fileNamePre, xDocPre)
        End Using
        ' Rewinds so the caller reads the zip from its start. The caller owns the returned stream
        ' and must dispose it.
        msZip.Position = 0

        Return msZip
    End Function

    Private Function addZipEntry(ByVal archive As ZipArchive, ByVal fileName As String, ByVal xdoc As XDocument) As Boolean
        ' A Nothing document produces no entry, so a partial filing still zips without error. The
        ' result is True either way.
        If xdoc IsNot Nothing Then
            Using ms As New MemoryStream()
                xdoc.Save(ms, SaveOptions.OmitDuplicateNamespaces)
                Dim archiveEntry As ZipArchiveEntry = archive.CreateEntry(fileName)
                Using sw As StreamWriter = New StreamWriter(archiveEntry.Open())
                    Using sr As StreamReader = New StreamReader(ms)
                        ' Save left the position at the end of the stream. Without rewinding,
                        ' ReadToEnd would return an empty string and the entry would be empty.
                        ms.Position = 0
                        ' The XML text is written through StreamWriter, which encodes it as UTF-8
                        ' by default.
                        sw.Write(sr.ReadToEnd)
                        ms.Position = 0
                    End Using
                End Using
            End Using
        End If
        Return True
    End Function

    Public Function guessArchiveFileName() As String
        'compose archive file name as {company name} {form type} {period end date}

        Dim archiveFileName As String
        Dim companyName As String = Nothing
        Dim formType As String = Nothing
        Dim periodEndDate As String = Nothing

        ' Without an instance document the name is just "unknown", and the form type and date stay
        ' Nothing.
        If IsNothing(xDocIns) Then
            companyName = "unknown"
        Else
            ' refresh and then merge with the instance document run before any namespace lookup
            ' below.
            Dim schema As New classXbrlSpecification
            schema.refresh()
            schema.merge(xDocIns)

            ' Inline filings tag facts as ix:nonNumeric elements whose name attribute holds the
            ' prefixed concept, for example name="dei:DocumentType". The match is on that literal
            ' string, prefix included.
            If isInlineXBRL Then
                Dim ns As XNamespace = schema.getXNamespace("ix")
                Dim nElement As XName = ns + "nonNumeric"
                Dim nAttribute As XName = "name"

                'entity name
                tryGetFactValue(companyName, xDocIns, nElement, nAttribute, "dei:EntityRegistrantName")

                'form type
                tryGetFactValue(formType, xDocIns, nElement, nAttribute, "dei:DocumentType")

                'period end date
                tryGetFactValue(periodEndDate, xDocIns, nElement, nAttribute, "dei:DocumentPeriodEndDate")
            Else
                ' Plain XBRL uses the concept itself as the element name, so the text of the first
                ' dei element with that name is taken.
                Dim ns As XNamespace = schema.getXNamespace("dei")

                'company name
                tryGetFactValue(companyName, xDocIns, ns + "EntityRegistrantName")

                'form type
                tryGetFactValue(formType, xDocIns, ns + "DocumentType")

                'period end date
                tryGetFactValue(periodEndDate, xDocIns, ns + "DocumentPeriodEndDate")
            End If
        End If

        ' A fact that is not found leaves its variable Nothing. The parts are joined through
        ' stringAdd with a space separator.
        archiveFileName = stringAdd(companyName, formType, " ")
        archiveFileName = stringAdd(archiveFileName, periodEndDate, " ")

        Return archiveFileName
    End Function

    ''' <summary>
    ''' Returns the text of the first descendant, in document order, that is named nElement and
    ''' whose nAttribute equals attributeValue exactly. That text includes all nested text. On no
    ''' match, value is left untouched and the result is False. xDoc must have a root element.
    ''' </summary>
    Private Function tryGetFactValue(ByRef value As String, ByVal xDoc As XDocument, ByVal nElement As XName, ByVal nAttribute As XName, ByVal attributeValue As String) As Boolean
        Dim nodes = From x In xDoc.Root.Descendants Where x.Name = nElement AndAlso Not IsNothing(x.Attribute(nAttribute)) AndAlso x.Attribute(nAttribute).Value = attributeValue
        Dim xElement As XElement = nodes.FirstOrDefault
        If IsNothing(xElement) Then
            Return False
        Else
            value = xElement.Value
            Return True
        End If
    End Function

    ''' <summary>
    ''' Works like the overload above, but matches on element name alone, with no attribute test.
    ''' </summary>
    Private Function tryGetFactValue(ByRef value As String, ByVal xDoc As XDocument, ByVal nElement As XName) As Boolean
        Dim nodes = From x In xDoc.Root.Descendants Where x.Name = nElement
        Dim xElement As XElement = nodes.FirstOrDefault
        If IsNothing(xElement) Then
            Return False
        Else
            value = xElement.Value
            Return True
        End If
    End Function

    Private Sub saveTemp(ByVal msArchive As MemoryStream)
        Dim fs As New FileStream("c:\temp\xxxx.zip", FileMode.Create)
        msArchive.Position = 0
        msArchive.WriteTo(fs)
        fs.Close()
    End Sub
End Class
