Imports System.Xml.Schema
Imports System.Xml.Linq
Imports System.Xml
Imports System.IO

''' <summary>
''' Wraps one XmlSchemaSet. Schemas are added, then compile must run before validate or any
''' GlobalElements lookup.
''' </summary>
Public Class xmlSchemaSetManager

    Public Property xmlSchemaSet As XmlSchemaSet

    ''' <summary>
    ''' Creates an xsdValidationSet with an empty XmlSchemaSet, - unless a parameter is passed 
    ''' </summary>
    ''' <param name="schemaSet"></param>
    Public Sub New(Optional ByVal schemaSet As XmlSchemaSet = Nothing)
        If schemaSet Is Nothing Then schemaSet = New XmlSchemaSet
        Me.xmlSchemaSet = schemaSet
    End Sub

    ''' <summary>
    ''' Adds a XmlSchema with the provided Uri
    ''' </summary>
    ''' <param name="uri"></param>
    ''' <returns></returns>
    Public Function add(uri As Uri) As xmlValidationEventLogger
        Dim xmlValidationEventLogger As New xmlValidationEventLogger
        Dim xrs As New XmlReaderSettings
        xrs.XmlResolver = xmlUrlResolver
        xrs.Async = True
        xrs.Schemas = xmlSchemaSet
        Dim schemaUri As String
        ' File URIs are opened by local path and all others by absolute URI string.
        If uri.IsFile Then
            schemaUri = uri.LocalPath
        Else
            schemaUri = uri.AbsoluteUri
        End If
        Using xr As XmlReader = XmlReader.Create(schemaUri, xrs)
            AddHandler xmlSchemaSet.ValidationEventHandler, xmlValidationEventLogger.validationEventHandler
            Try
                ' A Nothing target namespace makes the set take it from the schema's own targetNamespace.
                xmlSchemaSet.Add(Nothing, xr)
            Finally
                RemoveHandler xmlSchemaSet.ValidationEventHandler, xmlValidationEventLogger.validationEventHandler
            End Try
        End Using
        Return xmlValidationEventLogger
    End Function

    ''' <summary>
    ''' Compiles the schema. Must be called before any validation or access to the compiled schema.
    ''' </summary>
    Public Sub compile()
        ' Adding schemas after this leaves the set uncompiled again, so compile must be called
        ' again.
        xmlSchemaSet.Compile()
    End Sub

    ''' <summary>
    ''' If the caller passes Nothing, a new logger is created and handed back through the ByRef. A
    ''' reused logger is not cleared, so earlier errors keep isOk False. Because a handler is
    ''' supplied, validation errors are logged rather than thrown.
    ''' </summary>
    Public Function validate(ByRef xd As XDocument, ByRef xmlValidationEventLogger As xmlValidationEventLogger) As Boolean
        If xmlValidationEventLogger Is Nothing Then xmlValidationEventLogger = New xmlValidationEventLogger
        xd.Validate(xmlSchemaSet, xmlValidationEventLogger.validationEventHandler)
        Return xmlValidationEventLogger.isOk
    End Function

    Public Function validate(xe As XElement, ByRef xmlValidationEventLogger As xmlValidationEventLogger) As Boolean
        If xmlValidationEventLogger Is Nothing Then xmlValidationEventLogger = New xmlValidationEventLogger
        Dim qName As New XmlQualifiedName(xe.Name.LocalName, xe.Name.NamespaceName)
        ' The element is matched by its qualified name against global element declarations, which
        ' exist only after compile.
        Dim xsType As XmlSchemaObject = xmlSchemaSet.GlobalElements(qName)
        If xsType Is Nothing Then
            ' With no global declaration, a detached copy is validated as a document root so the
            ' missing declaration is reported to the handler.
            Dim xdCopy As New XDocument(New XElement(xe))
            xdCopy.Validate(xmlSchemaSet, xmlValidationEventLogger.validationEventHandler)
            Return xmlValidationEventLogger.isOk
        End If
        xe.Validate(xsType, xmlSchemaSet, xmlValidationEventLogger.validationEventHandler)
        Return xmlValidationEventLogger.isOk
    End Function

    ''' <summary>
    ''' Generates and adds include statements to the provided schema
    ''' </summary>
    ''' <param name="xmlSchema"></param>
    ''' <param name="parentUri"></param>
    Public Sub loadImports(ByRef xmlSchema As XmlSchema, ByVal parentUri As Uri)
        ' Adds one xs:import for every other schema in the set, with its location computed by
        ' getUriValue against parentUri. The parent is skipped only when SourceUri equals
        ' parentUri.AbsoluteUri exactly. Calling this twice adds every import twice.
        For Each xma As XmlSchema In xmlSchemaSet.Schemas
            If xma.SourceUri <> parentUri.AbsoluteUri Then
                Dim xsi As New XmlSchemaImport
                xsi.Namespace = xma.TargetNamespace
                xsi.SchemaLocation = getUriValue(xma.SourceUri, parentUri, UriKind.Relative, True)
                xmlSchema.Includes.Add(xsi)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets a schema by namespace
    ''' </summary>
    ''' <param name="result">XmlSchema</param>
    ''' <param name="xNamespace">XNamespace</param>
    ''' <returns>True if found, otherwise False</returns>
    Public Function tryGetXmlSchema(ByRef result As XmlSchema, xNamespace As XNamespace) As Boolean
        ' The first schema with the namespace wins. On a miss, result is left untouched. A schema
        ' with no targetNamespace matches XNamespace.None, since VB treats Nothing and "" as equal
        ' strings.
        For Each xma As XmlSchema In xmlSchemaSet.Schemas
            If xma.TargetNamespace = xNamespace.NamespaceName Then
                result = xma
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Gets a schema by source uri
    ''' </summary>
    ''' <param name="result">XmlSchema</param>
    ''' <param name="sourceUri">String</param>
    ''' <returns>True if found, otherwise False</returns>
    Function tryGetXmlSchema(ByRef result As XmlSchema, sourceUri As String) As Boolean
        For Each xma As XmlSchema In xmlSchemaSet.Schemas
            ' Exact string match on SourceUri, so the text must have the same form as the schema's
            ' SourceUri.
            If xma.SourceUri = sourceUri Then
                result = xma
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Creates a list of schemas in the set. The order is lost!
    ''' </summary>
    ''' <returns></returns>
    Public Function getSchemas() As List(Of XmlSchema)
        Dim result As New List(Of XmlSchema)
        For Each schema As XmlSchema In xmlSchemaSet.Schemas
            result.Add(schema)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns a list of schemas imported by the schema assigned to the provided namespace
    ''' </summary>
    ''' <param name="targetNamespace"></param>
    ''' <returns></returns>
    Public Function getImportSchemas(targetNamespace As XNamespace) As List(Of XmlSchema)
        ' An unknown namespace leaves xmlSchema as Nothing, which gives an empty list.
        Dim xmlSchema As XmlSchema = Nothing
        tryGetXmlSchema(xmlSchema, targetNamespace)
        Return getImportSchemas(xmlSchema)
    End Function

    ''' <summary>
    ''' Returns a list of schemas imported by the provided schema
    ''' </summary>
    ''' <param name="xmlSchema"></param>
    ''' <returns></returns>
    Public Function getImportSchemas(xmlSchema As XmlSchema) As List(Of XmlSchema)
        Dim result As New List(Of XmlSchema)
        If xmlSchema Is Nothing Then Return result
        Dim enumerator As XmlSchemaObjectEnumerator = xmlSchema.Includes.GetEnumerator
        Do While enumerator.MoveNext
            ' Only XmlSchemaImport entries are used; xs:include and xs:redefine entries are
            ' skipped.
            Dim xmlSchemaImportEntry As XmlSchemaImport = TryCast(enumerator.Current, XmlSchemaImport)
            If xmlSchemaImportEntry Is Nothing Then Continue Do
            Dim xNamespace As XNamespace = xmlSchemaImportEntry.Namespace
            Dim xmlSchemaImport As XmlSchema = Nothing
            If tryGetXmlSchema(xmlSchemaImport, xNamespace) Then
                result.Add(xmlSchemaImport)
            End If
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Returns a list of linkbaseRef elements. If a role is supplied, only linkbaseRef elements with a matching xlink:role are returned.
    ''' A list with the containing xmlSchema and the element pair is returned. Elements are listed in the order encountered.
    ''' </summary>
    ''' <param name="role"></param>
    ''' <returns></returns>
    Public Function getSchemaSetLinkbaseRefElements(Optional ByVal role As String = Nothing) As List(Of Tuple(Of XmlSchema, XmlElement))
        ' Results are grouped by schema in the set's enumeration order, then by position within
        ' each schema.
        Dim resultList As New List(Of Tuple(Of XmlSchema, XmlElement))
        For Each xmlSchema As XmlSchema In xmlSchemaSet.Schemas
            resultList.AddRange(getSchemaLinkbaseRefElements(xmlSchema, role))
        Next
        Return resultList
    End Function

    ''' <summary>
    ''' Returns a list of linkbaseRef elements. If a role is supplied, only linkbaseRef elements with a matching xlink:role are returned.
    ''' A list with the containing xmlSchema and the element pair is returned. Elements are listed in the order encountered.
    ''' </summary>
    ''' <param name="xmlSchema"></param>
    ''' <param name="role"></param>
    ''' <returns></returns>
    Public Overloads Function getSchemaLinkbaseRefElements(ByRef xmlSchema As XmlSchema, Optional ByVal role As String = Nothing) As List(Of System.Tuple(Of XmlSchema, XmlElement))
        Dim resultList As New List(Of Tuple(Of XmlSchema, XmlElement))
        getUri(xmlSchema.TargetNamespace, Nothing, UriKind.Absolute, True)
        Dim enumerator As XmlSchemaObjectEnumerator = xmlSchema.Items.GetEnumerator
        Do While enumerator.MoveNext
            Dim xmlSchemaObject As XmlSchemaObject = enumerator.Current
            ' Only top-level annotations are searched. Annotations inside element or type
            ' declarations are not.
            If xmlSchemaObject.GetType = GetType(XmlSchemaAnnotation) Then
                Dim annotationEenumerator As XmlSchemaObjectEnumerator = CType(xmlSchemaObject, XmlSchemaAnnotation).Items.GetEnumerator
                Do While annotationEenumerator.MoveNext
                    Dim annotationObject As XmlSchemaObject = annotationEenumerator.Current
                    If annotationObject.GetType = GetType(XmlSchemaAppInfo) Then
                        Dim appInfo As XmlSchemaAppInfo = CType(annotationObject, XmlSchemaAppInfo)
                        Dim elements As IEnumerable(Of XmlElement)
                        If String.IsNullOrEmpty(role) Then
                            ' Matching is on the prefixed name, so linkbaseRef elements written
                            ' with a prefix other than "link", or xlink:role with a prefix other
                            ' than "xlink", are not found.
                            elements = (From node As XmlNode In appInfo.Markup
                                        Where node.Name = "link:linkbaseRef"
                                        Select CType(node, XmlElement))
                        Else
                            ' Without an xlink:role attribute, an element never matches a given
                            ' role. Role comparison is an exact string match.
                            elements = (From node As XmlNode In appInfo.Markup
                                        Where node.Name = "link:linkbaseRef" AndAlso Not IsNothing(node.Attributes("xlink:role")) AndAlso node.Attributes("xlink:role").Value = role
                                        Select CType(node, XmlElement))
                        End If
                        For Each element As XmlElement In elements
                            resultList.Add(New Tuple(Of XmlSchema, XmlElement)(xmlSchema, element))
                        Next
                    End If
                Loop
            End If
        Loop
        Return resultList
    End Function

    ''' <summary>
    ''' Creates a statistics XElement for the xmlSchemaSet. If detailed (optional default TRUE) is set, issues a getStats for each element in the set
    ''' </summary>
    ''' <param name="detailed"></param>
    ''' <returns></returns>
    Public Function getStats(Optional ByVal detailed As Boolean = True) As XElement
        Dim result As New XElement("xmlSchemaSet", New XAttribute("schemas", xmlSchemaSet.Schemas.Count))
        If detailed Then
            For Each schema As Object In xmlSchemaSet.Schemas
                result.Add(getStats(schema))
            Next
        End If
        Return result
    End Function

    Public Function getStats(xmlSchema As XmlSchema) As XElement
        Dim result As New XElement("xmlSchema", New XAttribute("TargetNamespace", If(xmlSchema.TargetNamespace, String.Empty)), New XAttribute("SourceUri", xmlSchema.SourceUri))
        For Each tpl As Tuple(Of XmlSchema, XmlElement) In getSchemaLinkbaseRefElements(xmlSchema)
            ' GetAttribute gives "" for a missing attribute, so a linkbaseRef without xlink:role
            ' is listed with role="".
            result.Add(New XElement("linkbaseRef", New XAttribute("role", tpl.Item2.GetAttribute("xlink:role")), New XAttribute("href", tpl.Item2.GetAttribute("xlink:href"))))
        Next
        Return result
    End Function

End Class
