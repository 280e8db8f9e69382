' Keeps label texts in a concurrent dictionary keyed by concept name, order, role and language.
' The dictionary is filled either from a saved resources element or from the label resources of a
' taxonomy schema. tryAddUpdate and tryGetValue fill in the same defaults for role and language
' before building a key, so callers that omit them reach the same entries. The xElement getter
' writes out every entry, and its setter replaces the whole dictionary.
Imports System.Collections.Concurrent
Imports clXBRL
Imports libCommon
Imports libInstance.moduleInstance
Imports System.Xml.Linq
Imports Humanizer
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread
Imports libEdgar


Public Class classResources
    Private instance As classInstance

    'resources are used to store labels for edited elements
    Private dicResourceByKey As ConcurrentDictionary(Of classKey, String)
    ''' <summary>
    ''' The setter always creates a new dictionary, which stays empty when the element is Nothing. A
    ''' later resource with the same key overwrites an earlier one, and a missing order reads as 0.
    ''' </summary>
    Public Property xElement As XElement
        Get
            Dim xe = New XElement(applicationNamespace + "resources")
            xe.Add((From pair In dicResourceByKey Select getResourceXElement(pair)))
            Return xe
        End Get
        Set(value As XElement)
            dicResourceByKey = New ConcurrentDictionary(Of classKey, String)
            If (Not IsNothing(value)) Then
                For Each xe In value.Elements(applicationNamespace + "resource")
                    Dim xbrlName = New classXbrlName(xmlGetAttributeString(xe.Attribute(applicationNamespace + "xbrlName"), ""))
                    Dim order = xmlGetAttributeSingle(xe.Attribute("order"), 0)
                    Dim role = xmlGetAttributeString(xe.Attribute("role"), "")
                    Dim lang = xmlGetAttributeString(xe.Attribute("lang"), "")
                    Dim key = New classKey(xbrlName, order, role, lang)
                    dicResourceByKey(key) = xe.Value
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The label becomes the element text; the name goes in an application-namespace attribute, and
    ''' order, role and lang go in unqualified ones, matching what the xElement setter reads.
    ''' </summary>
    Private Function getResourceXElement(keyValuePair As KeyValuePair(Of classKey, String)) As XElement
        Return New XElement(applicationNamespace + "resource",
                            keyValuePair.Value,
                          New XAttribute(applicationNamespace + "xbrlName", keyValuePair.Key.xbrlName.getValue(True)),
                          New XAttribute("order", keyValuePair.Key.order),
                          New XAttribute("role", keyValuePair.Key.role),
                          New XAttribute("lang", keyValuePair.Key.lang)
                          )
    End Function
    Public Sub New(instance As classInstance, xElement As XElement)
        Me.instance = instance
        Me.xElement = xElement
    End Sub
    Public Sub New(instance As classInstance, xbrl As classXbrl)
        Me.instance = instance
        dicResourceByKey = New ConcurrentDictionary(Of classKey, String)
        'initialize resources with the labels by name and order in the taxonomy to be updated by the user
        For Each keyValuePair In xbrl.xbrlSchema.labels.dicResourceByKey
            Dim key = New classKey(instance, xbrl, keyValuePair.Key)
            ' TryAdd keeps the first label when two taxonomy keys map to the same key here.
            dicResourceByKey.TryAdd(key, keyValuePair.Value.value)
        Next
    End Sub

    ''' <summary>
    ''' An empty role or language defaults to the standard label role and the default culture
    ''' language, and order defaults to 1. A call with only a name therefore stores under (name, 1,
    ''' label role, default language). Any existing label is overwritten, and True is always
    ''' returned.
    ''' </summary>
    Public Function tryAddUpdate(ByRef label As String, xbrlName As classXbrlName, Optional order As Single = 1, Optional role As String = Nothing, Optional lang As String = Nothing) As Boolean
        If String.IsNullOrEmpty(role) Then role = xbrlSpec.getXNamespace("roleLabel").NamespaceName
        If String.IsNullOrEmpty(lang) Then lang = xbrlSpec.getDefaultCultureLang()
        Dim key = New classKey(xbrlName, order, role, lang)
        dicResourceByKey(key) = label
        Return True
    End Function
    ''' <summary>
    ''' Applies the same defaults as tryAddUpdate, so both address the same entry; label is set to
    ''' Nothing on a miss.
    ''' </summary>
    Public Function tryGetValue(ByRef label As String, xbrlName As classXbrlName, Optional order As Single = 1, Optional role As String = Nothing, Optional lang As String = Nothing) As Boolean
        If String.IsNullOrEmpty(role) Then role = xbrlSpec.getXNamespace("roleLabel").NamespaceName
        If String.IsNullOrEmpty(lang) Then lang = xbrlSpec.getDefaultCultureLang()
        Dim key = New classKey(xbrlName, order, role, lang)
        Dim found = dicResourceByKey.TryGetValue(key, label)
        If Not found Then label = Nothing
        Return found
    End Function

    Public Function getStats() As XElement
        Return New XElement("resources", New XAttribute("items", dicResourceByKey.Count))
    End Function
    ''' <summary>
    ''' Dictionary key: two keys are equal only when name, order, role and language all match, and
    ''' the hash XORs the four parts.
    ''' </summary>
    Public Class classKey
        Public xbrlName As classXbrlName
        Public order As Single
        Public role As String
        Public lang As String
        Public Sub New(xElement As XElement)
            xbrlName = xmlGetAttributesXbrlName(xElement.Attribute(applicationNamespace + "xbrlname"), Nothing, Nothing, True)
            order = xmlGetAttributeSingle(xElement.Attribute("order"), 0)
            role = xmlGetAttributeString(xElement.Attribute("role"), "")
            lang = xmlGetAttributeString(xElement.Attribute("lang"), "")
        End Sub
        Public Sub New(instance As classInstance, xbrl As classXbrl, xbrlResourceKey As classXbrlLinkbase.classXbrlLink.classXbrlResource.classKey)
            ' Resolves the resource's href to a concept name through the instance before copying
            ' order, role and language.
            instance.tryGetXbrlName(xbrlName, xbrlResourceKey.href, xbrl, xbrl.xbrlSchema.uri, False, True)
            order = xbrlResourceKey.order
            role = xbrlResourceKey.role
            lang = xbrlResourceKey.lang
        End Sub
        Public Sub New(xbrlName As classXbrlName, order As Single, role As String, lang As String)
            Me.xbrlName = xbrlName
            Me.order = order
            Me.role = role
            Me.lang = lang
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim key As classKey = obj
            Return Object.Equals(xbrlName, key.xbrlName) AndAlso Object.Equals(order, key.order) AndAlso Object.Equals(role, key.role) AndAlso Object.Equals(lang, key.lang)
        End Function
        Public Overrides Function ToString() As String
            Return xbrlName.ToString & " " & order.ToString & " " & role & " " & lang
        End Function

        ''' <summary>
        ''' role and lang must not be Nothing here, because their GetHashCode is called directly.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return xbrlName.GetHashCode Xor order.GetHashCode Xor role.GetHashCode Xor lang.GetHashCode
        End Function
    End Class

End Class
