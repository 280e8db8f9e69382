' Splits an entry path into name, prefix, extension and directory parts, and sets up the XBRL
' registries and schema sets used when loading. classEntryFileInfo works on "/"-separated paths:
' its constructor fills every property once from one full name, and getId then cuts an identifier
' out of the stored file name. initializeXbrl rebuilds the specification, then loads the measure
' and data type registries one after the other. getXmlSchemaSetAsync fetches each schema named in
' a schemaLocation value through the caller's session and gathers them into one XmlSchemaSet.
Imports System.IO
Imports System.Xml.Schema
Imports libCommon.moduleEnumExtensions

Partial Public Module moduleXbrlGeneral

#Region "XBRL 2.1 REFERENCES - Private and Public Loading"

    ''' <summary>
    ''' Information on XBRL file entries and sometimes files
    ''' </summary>
    ''' <remarks>Primary class for accessing reporting entry underlying files and folders.</remarks>
    Public Class classEntryFileInfo
        ''' <summary>
        ''' entryName keeps the name exactly as passed; filePath starts equal to it and changes only
        ''' for folder entries.
        ''' </summary>
        Public Property entryName As String
        Public Property fileName As String
        Public Property filePrefix As String
        Public Property fileExtension As String
        Public Property filePath As String
        Public Property fileDirectory As String
        ''' <summary>
        ''' Holds the directory part with "/" separators, e.g. "root/sub" for "root/sub/a.xml";
        ''' fileDirectory is its last segment ("sub") and fileRootDirectory its first ("root").
        ''' </summary>
        Public Property fileDirectoryPath As String
        Public Property fileRootDirectory As String
        Public ReadOnly Property isAFolder As Boolean
            Get
                ' An entry ending in a separator, such as "root/sub/", has an empty file name and
                ' so counts as a folder.
                If fileName.Length > 0 Then
                    Return fileName.Substring(fileName.Length - 1) = "\"
                Else
                    Return True
                End If
            End Get
        End Property

        Public Sub New(fullName As String)

            Dim fileDirSeparatorChar As Char = Path.DirectorySeparatorChar
            Dim fileAltDirSeparatorChar As Char = Path.AltDirectorySeparatorChar
            Dim lastSlashPosition As Integer

            entryName = fullName
            filePath = entryName
            lastSlashPosition = filePath.LastIndexOf(fileAltDirSeparatorChar)

            Dim fullPath As String = System.IO.Path.GetDirectoryName(fullName)
            ' Separators are turned into "/" so that the later IndexOf and LastIndexOf searches on
            ' "/" find every level.
            fullPath = fullPath.Replace(fileDirSeparatorChar, fileAltDirSeparatorChar)

            fileName = System.IO.Path.GetFileName(fullName)
            fileExtension = System.IO.Path.GetExtension(fullName)

            ' The prefix is the name before the last dot: "a.b.xml" gives "a.b", and a name with
            ' no dot is kept whole.
            lastSlashPosition = fileName.LastIndexOf(".")
            If lastSlashPosition = -1 Then
                filePrefix = fileName
            Else
                filePrefix = fileName.Substring(0, lastSlashPosition)
            End If
            fileDirectoryPath = fullPath

            lastSlashPosition = fullPath.LastIndexOf(fileAltDirSeparatorChar)
            If lastSlashPosition > -1 Then
                fileDirectory = fullPath.Substring(lastSlashPosition + 1)
            Else
                ' A directory with one level, as in "a/c.xml", has no "/" here, so the whole
                ' path is the directory name.
                fileDirectoryPath = fullPath
                fileDirectory = fullPath
            End If

            ' With a single level, as in "sub/a.xml", there is no "/" and fileRootDirectory is
            ' empty.
            lastSlashPosition = fullPath.IndexOf(fileAltDirSeparatorChar)
            If lastSlashPosition > -1 Then
                fileRootDirectory = fullPath.Substring(0, lastSlashPosition)
            Else
                fileRootDirectory = ""
            End If

            ' For "root/sub/", filePath drops the trailing slash and becomes "root/sub".
            If isAFolder Then
                lastSlashPosition = filePath.LastIndexOf(fileAltDirSeparatorChar)
                If lastSlashPosition > -1 Then
                    filePath = filePath.Substring(0, lastSlashPosition)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Skips one character after the preface and one before the postface. For "abc_123_def.xml"
        ''' with "abc" and "def", positions 0 and 8 give start 4 and length 3, so "123". If the
        ''' preface is missing or the postface is not far enough after it, the whole file name is
        ''' returned.
        ''' </summary>
        Public Function getId(preface As String, postface As String) As String
            Dim prefacePosition As Integer
            Dim postfacePosition As Integer
            Dim result As String = ""
            result = fileName
            prefacePosition = result.IndexOf(preface)
            postfacePosition = result.IndexOf(postface)
            If prefacePosition > -1 And postfacePosition > prefacePosition + Len(preface) + 1 Then
                prefacePosition = prefacePosition + Len(preface) + 1
                postfacePosition = postfacePosition - prefacePosition - 1
                result = result.Substring(prefacePosition, postfacePosition)
            End If
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Returns the Task of the registry loads, so a caller can await them before an import reads
    ''' the registries.
    ''' </summary>
    Public Async Function initializeXbrl() As Task
        xbrlSpec = New classXbrlSpecification
        xbrlSpec.refresh()

        ' Measures
        Dim session = New libCommon.classXmlRetriever
        measureRegistry = New classXbrlMeasures()
        Await measureRegistry.load(session)

        dataTypeRegistry = New classXbrlDataTypeRegistry()
        Await dataTypeRegistry.load(Nothing, Nothing, session)

    End Function

    Public Async Function getXmlSchemaSetAsync(schemaLocation As String, session As libCommon.classXmlRetriever, saveOptions As libCommon.classXmlRetriever.enumSaveOptions, Optional throwException As Boolean = True) As Task(Of XmlSchemaSet)

        Dim xmlSchemas As XmlSchemaSet = New XmlSchemaSet
        Dim locations As String() = {}
        Dim Content As libCommon.classXmlRetriever.classXmlSchemaRequest


        ' A null or empty schemaLocation returns an empty schema set.
        If Not String.IsNullOrEmpty(schemaLocation) Then
            ' The value is read as namespace and URI pairs split on whitespace, and only the
            ' URI is used. Each URI must be absolute, or New Uri throws.
            locations = schemaLocation.Trim().Split(CType(Nothing, Char()), StringSplitOptions.RemoveEmptyEntries)
            ' An odd count leaves the last namespace without a URI, so locations(x + 1) throws.
            For x As Integer = 0 To locations.Count() - 1 Step 2
                ' With throwException False, a failure for one pair is dropped and the loop goes
                ' on; otherwise it propagates and no set is returned.
                Try
                Dim nsString As String = locations(x)
                Dim uriString As String = locations(x + 1)
                Dim uri As Uri = New Uri(uriString)
                Content = Await session.processSchemaRequest(uri, saveOptions, True)
                xmlSchemas.Add(Content.xmlSchema)
                Catch ex As Exception When Not throwException
                End Try
            Next
        End If
        Return xmlSchemas

    End Function

#End Region

End Module
