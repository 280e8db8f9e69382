Imports System.Xml
Imports libCommon
Imports clXBRL
Imports clXBRL.moduleXbrlGeneral

''' <summary>
''' The concepts an instance uses, by their xbrl name.
''' </summary>
Public Class classConcepts

    ''' <summary>
    ''' The owning instance; the schema constructor names each concept through its tryGetXbrlName.
    ''' </summary>
    Public instance As classInstance
    ''' <summary>
    ''' Keyed by classXbrlName, so lookup and replacement depend on that class's equality and hash
    ''' code; the dictionary holds at most one concept per name.
    ''' </summary>
    Public dicConcepts As New Dictionary(Of classXbrlName, classConcept)

    Public Property xElement As XElement
        Get
            ' Built afresh on every read from the current dictionary, in its enumeration order;
            ' changing the returned element does not change the concepts.
            Dim xe As New XElement(applicationNamespace + "concepts")
            xe.Add(dicConcepts.Values.Select(Function(concept) concept.xElement))
            Return xe
        End Get
        Set(value As XElement)
            ' The old concepts are dropped first, so a Nothing element leaves the set empty rather
            ' than unchanged.
            dicConcepts = New Dictionary(Of classXbrlName, classConcept)
            ' A missing element gives no concepts.
            If IsNothing(value) Then Return
            For Each xeConcept In value.Elements(applicationNamespace + "concept")
                ' Going through addUpdate means that of two elements with the same xbrl name the
                ' later one wins, with no error.
                addUpdate(New classConcept(Me, xeConcept))
            Next
        End Set
    End Property

    Public Sub New(instance As classInstance, xe As XElement)
        Me.instance = instance
        Me.xElement = xe
    End Sub

    ''' <summary>
    ''' Takes every concept of the filing's schema set, named through the instance's name manager.
    ''' </summary>
    Public Sub New(instance As classInstance, xbrl As classXbrl)
        Me.instance = instance
        For Each item In xbrl.xbrlSchema.xbrlConcepts.dicConceptByHref
            Dim xbrlName As classXbrlName = Nothing
            ' A concept whose href gives no name is left out; the href is the key of
            ' dicConceptByHref.
            If instance.tryGetXbrlName(xbrlName, item.Key, xbrl, xbrl.xbrlSchema.uri, False, False) Then
                ' The name from tryGetXbrlName replaces the one the constructor built from the
                ' schema prefix and local name.
                addUpdate(New classConcept(Me, item.Value) With {.xbrlName = xbrlName})
            End If
        Next
    End Sub

    Public Function tryGetConcept(ByRef concept As classConcept, xbrlName As classXbrlName) As Boolean
        ' When the name is absent the result is False and concept is set to Nothing.
        Return dicConcepts.TryGetValue(xbrlName, concept)
    End Function

    ''' <summary>
    ''' Adds the concept, or replaces the one with the same xbrl name.
    ''' </summary>
    Public Sub addUpdate(concept As classConcept)
        ' Assigning through the indexer overwrites an existing entry where Add would throw on the
        ' duplicate key.
        dicConcepts(concept.xbrlName) = concept
    End Sub

    Public Class classConcept
        Public concepts As classConcepts
        Public Property xbrlName As classXbrlName
        Public Property type As XmlQualifiedName
        Public Property substitutionGroup As XmlQualifiedName
        Public Property periodType As enumPeriodType
        Public Property balance As enumConceptBalance
        Public Property isAbstract As Boolean

        ''' <summary>
        ''' The .NET type of the concept's data type, from the data type registry; Nothing when the
        ''' type is not registered.
        ''' </summary>
        Public ReadOnly Property dataType As Type
            Get
                Dim xbrlDataType As classXbrlDataTypeRegistry.classXbrlDataType = Nothing
                ' The registry is asked on every read, so the result follows the registration
                ' current at that moment.
                If dataTypeRegistry.tryGetType(xbrlDataType, type) Then Return xbrlDataType.type
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property isNumeric As Boolean
            Get
                ' An unregistered type hands Nothing to isNumericType.
                Return isNumericType(dataType)
            End Get
        End Property

        Public Sub New(concepts As classConcepts, xbrlConcept As classXbrlSchema.classXbrlConcept)
            Me.concepts = concepts
            xbrlName = New classXbrlName(xbrlConcept.prefix, xbrlConcept.name)
            type = xbrlConcept.type
            substitutionGroup = xbrlConcept.substitutionGroup
            ' Enum.TryParse accepts names in any case or numbers; when it fails, a Nothing string
            ' included, it sets the property to the enum's zero value.
            [Enum].TryParse(xbrlConcept.periodType, True, periodType)
            [Enum].TryParse(xbrlConcept.balance, True, balance)
            isAbstract = xbrlConcept.isAbstract
        End Sub

        Public Sub New(concepts As classConcepts, xe As XElement)
            Me.concepts = concepts
            Me.xElement = xe
        End Sub

        ''' <summary>
        ''' Qualified names are written as {namespace}name.
        ''' </summary>
        Public Property xElement As XElement
            Get
                Dim xe As New XElement(applicationNamespace + "concept")
                xmlSetAttributeString(xe, applicationNamespace + NameOf(xbrlName), xbrlName.ToString)
                ' XName.ToString writes "{namespace}name", or only the local name when the
                ' namespace is empty; getXmlQualifiedName turns it back.
                If Not IsNothing(type) Then xmlSetAttributeString(xe, applicationNamespace + NameOf(type), XName.Get(type.Name, type.Namespace).ToString)
                If Not IsNothing(substitutionGroup) Then xmlSetAttributeString(xe, applicationNamespace + NameOf(substitutionGroup), XName.Get(substitutionGroup.Name, substitutionGroup.Namespace).ToString)
                ' Written by enum name; the setter reads them back with unknown and none for a
                ' missing attribute.
                xe.SetAttributeValue(applicationNamespace + NameOf(periodType), periodType.ToString)
                xe.SetAttributeValue(applicationNamespace + NameOf(balance), balance.ToString)
                xmlSetAttributeBoolean(xe, applicationNamespace + NameOf(isAbstract), isAbstract)
                Return xe
            End Get
            Set(value As XElement)
                xbrlName = New classXbrlName(xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(xbrlName)), ""))
                type = getXmlQualifiedName(value.Attribute(applicationNamespace + NameOf(type)))
                substitutionGroup = getXmlQualifiedName(value.Attribute(applicationNamespace + NameOf(substitutionGroup)))
                ' Unlike the schema constructor, a missing attribute gives unknown or none here,
                ' not the enum's zero value.
                periodType = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(periodType)), enumPeriodType.unknown), enumPeriodType)
                balance = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(balance)), enumConceptBalance.none), enumConceptBalance)
                isAbstract = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(isAbstract)), False)
            End Set
        End Property

        Private Shared Function getXmlQualifiedName(xa As XAttribute) As XmlQualifiedName
            If IsNothing(xa) Then Return Nothing
            ' XName.Get splits "{namespace}name" at the braces; text without braces gives an empty
            ' namespace.
            Dim xn = XName.Get(xa.Value)
            Return New XmlQualifiedName(xn.LocalName, xn.NamespaceName)
        End Function

        Public Overrides Function ToString() As String
            Return xbrlName.ToString
        End Function
    End Class

End Class
