' Loads statement layout definitions from an XML document into a list of items, each carrying
' sheet, title and identification attributes plus its own ordered list of lines. The outer
' constructor takes the application-namespace item elements at the top level of the document,
' builds one classItem per element and sorts them by their order attribute. Each classItem fills
' itself through its write-only xElement setter, which also builds and sorts its lines.
Imports System.Xml.Linq
Imports libCOmmon.moduleExtensions
Imports libCommon.moduleXML

Public Class classStatementFormats

    Public Property items As List(of classItem)

    Public Sub New(ByVal xDoc As XDocument)

        items = New List(Of classItem)

        Dim xeItems = xDoc.Elements(applicationNamespace + "item")

        If xeItems IsNot Nothing Then
            ' Sorting uses the parsed order value, so items without an order attribute (read as 0)
            ' come first; Order By is stable, so equal orders keep document order.
            items = (From xeItem In xeItems Select item = New classItem(xeItem) Order By item.order).ToList
        Else
            items = New List(Of classItem)
        End If

    End Sub

    ''' <summary>
    ''' One statement entry; all its state is set from a single XML element when it is constructed.
    ''' </summary>
    Public Class classItem

        Public Property sheetName As String
        Public Property title As String
        Public Property subTitle As String

        Public Property role As String
        Public Property id As String
        Public Property order As Integer

        Public Property lines As List(Of classLine)

        ''' <summary>
        ''' Assigning an element resets every property: missing attributes become empty strings, and
        ''' lines is always replaced, so a second assignment drops the earlier lines.
        ''' </summary>
        Public WriteOnly Property xElement As XElement
            Set(value As XElement)
                sheetName = xmlGetAttributeString(value.Attribute(applicationNamespace + "sheetName"), "")
                title = xmlGetAttributeString(value.Attribute(applicationNamespace + "title"), "")
                subTitle = xmlGetAttributeString(value.Attribute(applicationNamespace + "subTitle"), "")
                role = xmlGetAttributeString(value.Attribute(applicationNamespace + "role"), "")
                id = xmlGetAttributeString(value.Attribute(applicationNamespace + "id"), "")
                order = xmlGetAttributeInteger(value.Attribute(applicationNamespace + "order"), 0)

                Dim xeLines = value.Element(applicationNamespace + "lines")

                If xeLines IsNot Nothing Then
                    ' Only line children of the lines element count; lines with order 3, 1, 2 end
                    ' up in the list as 1, 2, 3.
                    lines = (From xeLine In xeLines.Elements(applicationNamespace + "line") Select line = New classLine(xeLine) Order By line.order).ToList
                Else
                    ' Without a lines element the list is empty rather than Nothing, so callers
                    ' can iterate it directly.
                    lines = New List(Of classLine)
                End If

            End Set
        End Property

        Sub New(ByVal xElement As XElement)
            ' MyClass binds to this class's own setter, so the element is parsed as part of
            ' construction.
            MyClass.xElement = xElement
        End Sub

        Public Class classLine

            Public Property name As String
            Public Property parentName As String

            Public Property preferredLabel As String
            Public Property conceptType As clXBRL.moduleXbrlGeneral.enumSimpleConceptType
            Public Property order As Integer

            Public Property xElement As XElement
                Get

                End Get
                Set(value As XElement)

                End Set
            End Property

            Sub New(ByVal xElement As XElement)
                MyClass.xElement = xElement
            End Sub

        End Class
    End Class

End Class
