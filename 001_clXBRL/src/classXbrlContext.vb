#Region "classXbrlContext imports"

Imports <xmlns:xbrli="http://www.xbrl.org/2003/instance">

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Linq
Imports clXBRL.moduleXbrlGeneral
Imports libCommon
Imports libCommon.bitChecker

#End Region

''' <summary>
''' An XBRL context as defined in the XBRL Specification.
''' 
''' If <see cref="objPeriod">objPeriod</see> and <see cref="identifierValue">identifierValue</see>
''' are all equal, then the two <see cref="classXbrlContext">contexts</see> can be considered EQUAL.
''' 
''' A context as defined in the XBRL Specification:
''' <example>
'''        <context id="c123">
'''            <entity>          <!-- Provide Entity Identifier (6 digit code for MUP). -->
'''            <identifier scheme="http://www.sec.gov/CIK">0000001111</identifier>
'''            </entity>
'''            <period>         <!-- Provide Date for General Info Elements like ParentCompanyInd. -->
'''                <instant>2009-12-31</instant>
'''            </period>
'''        </context>
''' </example>
''' </summary>
Public Class classXbrlContext
    Implements INotifyPropertyChanged, IComparable(Of classXbrlContext)

#Region "classXbrlContext constructor"

    ''' <summary>
    ''' classXbrl class representing the XBRL document.
    ''' </summary>
    Public xbrl As classXbrl

    ''' <summary>
    ''' A constructor allowing to assign the member xbrl.
    ''' </summary>
    ''' <param name="xbrl">The XBRL document.</param>
    ''' <param name="xElement">The xElement to initialise with.</param>
    Public Sub New(xbrl As classXbrl, xElement As XElement)
        Me.xbrl = xbrl
        Me.xElement = xElement
    End Sub

#End Region

#Region "Context properties"

    Private _id As String
    ''' <summary>
    ''' id Attribute of Context
    ''' </summary>
    Property id As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _identifierScheme As String
    ''' <summary>
    ''' Identifier of a Company like a US-CIK
    ''' Identifier of the Company followed by their identifier scheme (e.g. "00012345" and "SEC CIK").
    ''' </summary>
    Property identifierScheme As String
        Get
            Return _identifierScheme
        End Get
        Set(value As String)
            _identifierScheme = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _identifierValue As String
    ''' <summary>
    ''' Identifier value of a Company
    ''' Identifier value of the Company (e.g. "00012345").
    ''' </summary>
    Property identifierValue As String
        Get
            Return _identifierValue
        End Get
        Set(value As String)
            _identifierValue = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _period As classPeriod
    Private ReadOnly _periodHandler As PropertyChangedEventHandler = New PropertyChangedEventHandler(AddressOf period_propertyChanged)
    ''' <summary>
    ''' class Period represents the date or date range during which the contained facts are assumed to be true. Each context MUST have one and only one period element.
    ''' This is an Instant or Duration in the XBRL Specification.
    ''' </summary>
    Property period As classPeriod
        Get
            Return _period
        End Get
        Set(value As classPeriod)
            If Not _period Is Nothing Then RemoveHandler _period.PropertyChanged, _periodHandler
            _period = value
            If Not _period Is Nothing Then AddHandler _period.PropertyChanged, _periodHandler
            NotifyPropertyChanged()
        End Set
    End Property

    Private _scenarios As classScenarios
    ''' <summary>
    ''' Scenarios of Context
    ''' </summary>
    Property scenarios As classScenarios
        Get
            Return _scenarios
        End Get
        Set(value As classScenarios)
            _scenarios = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _segments As classSegments
    ''' <summary>
    ''' Segments of Context
    ''' </summary>
    Property segments As classSegments
        Get
            Return _segments
        End Get
        Set(value As classSegments)
            _segments = value
            NotifyPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' class Period represents the date or date range during which the contained facts are assumed to be true. Each context MUST have one and only one period element.
    ''' 
    ''' <xbrli:period> <xs:documentation> The period of time for which facts in this context apply. Each context requires exactly one period. </xs:documentation>
    ''' </summary>
    Public Class classPeriod
        Implements INotifyPropertyChanged, IComparable(Of classPeriod)

#Region "Period class properties"

        Private _periodType As enumPeriodType
        Private _instant As Date?
        Private _startDate As Date?
        Private _endDate As Date?

        ''' <summary>
        ''' Date the Context is pointing to
        ''' </summary>
        Property instant As Date?
            Get
                Return _instant
            End Get
            Set(value As Date?)
                _instant = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Start of Date-Range the Context is pointing to
        ''' </summary>
        Property startDate As Date?
            Get
                Return _startDate
            End Get
            Set(value As Date?)
                _startDate = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' End of Date-Range the Context is pointing to
        ''' </summary>
        Property endDate As Date?
            Get
                Return _endDate
            End Get
            Set(value As Date?)
                _endDate = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Type of the Period
        ''' </summary>
        Property periodType As enumPeriodType
            Get
                Return _periodType
            End Get
            Set(value As enumPeriodType)
                _periodType = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' xElement of the class Period
        ''' </summary>
        Property xElement As XElement
            Get

                ' A new tree is built on every call, so changes to the returned element never flow
                ' back into the period. Dates are written as yyyy-MM-dd and any time of day is
                ' dropped, e.g. 2009-12-31 14:00 becomes "2009-12-31". The dates matching the
                ' period type must be set, or .Value throws InvalidOperationException.
                Dim xePeriod As New XElement(xbrlSpec.xbrli + "period")
                Select Case _periodType
                    Case enumPeriodType.instant
                        Dim xeInstant As New XElement(xbrlSpec.xbrli + "instant")
                        xeInstant.Value = Me.instant.Value.ToString("yyyy-MM-dd")
                        xePeriod.Add(xeInstant)
                    Case enumPeriodType.duration
                        Dim xeStartDate As New XElement(xbrlSpec.xbrli + "startDate")
                        Dim xeEndDate As New XElement(xbrlSpec.xbrli + "endDate")
                        xeStartDate.Value = Me.startDate.Value.ToString("yyyy-MM-dd")
                        xeEndDate.Value = Me.endDate.Value.ToString("yyyy-MM-dd")
                        xePeriod.Add(xeStartDate)
                        xePeriod.Add(xeEndDate)
                    Case enumPeriodType.forever
                        Dim xeForever As New XElement(xbrlSpec.xbrli + "forever")
                        xePeriod.Add(xeForever)
                    Case Else
                        Throw New periodTypeException(periodType)
                End Select
                Return xePeriod
            End Get
            Set(value As XElement)
                ' Nothing leaves the period untouched. Fields of the other period kinds are not
                ' cleared, so loading an instant into a former duration keeps its old startDate
                ' and endDate.
                If value Is Nothing Then
                    Exit Property
                End If
                ' startDate takes precedence over instant, and instant over forever. An element
                ' with none of them gets unknown, for which the getter throws
                ' periodTypeException. A startDate without an endDate fails with
                ' NullReferenceException when the endDate is read.
                Dim xeStartDate As XElement = value.Element(xbrlSpec.xbrli + "startDate")
                If Not xeStartDate Is Nothing Then
                    'start and enddate available => period
                    Dim xeEndDate As XElement = value.Element(xbrlSpec.xbrli + "endDate")
                    ' periodType is assigned before the dates, and each assignment raises its own
                    ' notification. A listener handling the periodType change still sees the
                    ' previous dates. Loading a duration raises three events: periodType,
                    ' startDate and endDate.
                    periodType = enumPeriodType.duration
                    startDate = CDate(xeStartDate.Value)
                    endDate = CDate(xeEndDate.Value)
                Else
                    Dim xeInstant As XElement = value.Element(xbrlSpec.xbrli + "instant")
                    If Not xeInstant Is Nothing Then
                        'instant given
                        periodType = enumPeriodType.instant
                        instant = CDate(xeInstant.Value)
                    Else
                        Dim xeForever As XElement = value.Element(xbrlSpec.xbrli + "forever")
                        If xeForever Is Nothing Then
                            periodType = enumPeriodType.unknown
                        Else
                            periodType = enumPeriodType.forever
                        End If
                    End If
                End If

            End Set
        End Property

#End Region

#Region "Period Property Changed eventhandler"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

        End Sub

#End Region

#Region "Period constructor"

        ''' <summary>
        ''' A constructor allowing to assign the member xElement.
        ''' </summary>
        ''' <param name="newXElement">The xElement to initialise with.</param>
        Sub New(newXElement As XElement)
            xElement = newXElement
        End Sub

#End Region

#Region "Clone"

        Function clone(context As Object) As classPeriod
            ' The clone is made by writing XML and reading it back. It therefore keeps only the
            ' date parts, and cloning an unknown period throws periodTypeException. The new
            ' period starts with no listeners.
            Return New classPeriod(Me.xElement)
        End Function

#End Region

#Region "CompareTo"

        Function CompareTo(other As classPeriod) As Integer _
        Implements IComparable(Of classPeriod).CompareTo
            Return comparePeriods(Me, other, False)
        End Function

#End Region

#Region "equals"

        ''' <summary>
        ''' Provide a int that helps identifying whether or not two objects are identical.
        ''' </summary>
        ''' <returns>A int value that represent a unique identifier for the hash-keys of two compared objects.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' This override, Equals and classEqualityComparer all go through hashPeriod and
            ' equatePeriods. Hash-based collections give the same answer whether they use the
            ' overrides or the comparer, and the two helpers must stay consistent with each other.
            Return hashPeriod(Me)
        End Function


        ''' <summary>
        ''' Overwrite of the equals function comparing two objects of type classXbrlContext.classPeriod.
        ''' </summary>
        ''' <param name="obj">The object to compare this object to.</param>
        ''' <returns>True if the objects pass all equals checks. False if not.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean

            ' Any other type than classPeriod is compared as Nothing.
            Dim rhsPeriod As classPeriod = TryCast(obj, classPeriod)

            Return equatePeriods(Me, rhsPeriod)

        End Function

        ''' <summary>
        ''' A class to provide the IEqualityComparer of the classPeriod class.
        ''' This allows class instances to compare equality of classPeriod-class objects.
        ''' </summary>
        Public Class classEqualityComparer

            Implements IEqualityComparer(Of classPeriod)

            Public Overloads Function Equals(x As classPeriod, y As classPeriod) As Boolean Implements IEqualityComparer(Of classPeriod).Equals
                Return equatePeriods(x, y)
            End Function

            Public Overloads Function GetHashCode(obj As classPeriod) As Integer Implements IEqualityComparer(Of classPeriod).GetHashCode

                Return hashPeriod(obj)

            End Function

        End Class

        ''' <summary>
        ''' Returns the EndDate of a classXbrlContext.classPeriod regardless of the period's type.
        ''' </summary>
        ''' <returns>The EndDate as date information.</returns>
        Function getEndDate() As Date
            ' This gives one comparable date per period: an instant 2009-12-31 and a duration
            ' 2009-01-01 to 2009-12-31 both return 2009-12-31. Forever and unknown return
            ' Date.MinValue, which is earlier than any real date.
            Select Case periodType

                Case enumPeriodType.instant
                    Return instant.Value
                Case enumPeriodType.duration
                    Return endDate.Value
                Case Else
                    Return Date.MinValue
            End Select
        End Function

#End Region

        Function contains(child As classPeriod) As Boolean
            Return contains(Me, child)
        End Function

        ''' <summary>
        ''' Only the period kinds and dates take part. A forever parent contains every child, even
        ''' an unknown one. An instant parent contains only an equal instant, and an unknown
        ''' parent contains nothing. A duration never sits inside an instant, and forever never sits
        ''' inside a duration.
        ''' </summary>
        Shared Function contains(parent As classPeriod, child As classPeriod) As Boolean

            If parent Is Nothing OrElse child Is Nothing Then
                Return False
            End If

            If parent.periodType = enumPeriodType.duration Then
                ' parent spans over a period

                If child.periodType = enumPeriodType.duration Then
                    ' child spans over a period
                    Return moduleLibrary.between(child.startDate.Value, child.endDate.Value, parent.startDate.Value, parent.endDate.Value)

                ElseIf child.periodType = enumPeriodType.instant Then
                    ' child is a single instant
                    Return moduleLibrary.between(child.instant, parent.startDate, parent.endDate, True, True, False)

                Else
                    Return False

                End If

            ElseIf parent.periodType = enumPeriodType.instant Then
                ' parent is single instant.
                If child.periodType = enumPeriodType.instant Then
                    ' child is a single instant
                    Return parent.instant = child.instant
                Else
                    Return False
                End If

            ElseIf parent.periodType = enumPeriodType.forever Then
                ' parent is forever
                Return True

            Else
                Return False
            End If

        End Function

    End Class

    ''' <summary>
    ''' Scenarios as defined in the XBRL Specification
    ''' <xbrldi:explicitMember 	dimension="country:CountryDomain">country:UnitedStates</xbrldi:explicitMember>
    ''' </summary>
    Public Class classScenarios

        Private context As classXbrlContext

#Region "Public properties"

        Property items As List(Of classScenarios.classScenario)

        ''' <summary>
        ''' A class scenario may hold members which inherited from members which have a parent within the segments-class.
        ''' The parent-child informaion will be representable via this tree structure.
        ''' </summary>
        Class classScenario

            Dim scenarios As classScenarios

            Public parent As classScenario
            Public children As List(Of classScenario)

            ''' <summary>
            ''' Dimension QName e.g. fpr:CountryDomain
            ''' </summary>
            ''' <returns>The dimension string value as XmlQualifiedName.</returns>
            Property dimension As XmlQualifiedName

            Private _value As String
            ''' <summary>
            ''' Scenario Member with QName e.g. fpr:UnitedStatesMember
            ''' </summary>
            ''' <returns>The value string value as XmlQualifiedName.</returns>
            Property value As String
                Get
                    Return _value
                End Get
                Set(value As String)
                    ' The early exit skips re-resolving unchanged text. Resolution uses the
                    ' document's namespace manager through scenarios.context, so scenarios must be
                    ' set before value; the constructor and tryGet both assign it first. Text that
                    ' does not resolve leaves qnValue Nothing, and the scenario is then compared
                    ' as plain text.
                    If _value = value Then Exit Property
                    _value = value
                    If Not moduleXML.tryGetXmlQualifiedName(_qnValue, _value, _
                                                                    scenarios.context.xbrl.xmlNamespaceManager, Nothing, False) Then
                        _qnValue = Nothing
                    End If
                End Set
            End Property

            Private _qnValue As XmlQualifiedName
            Property qnValue As XmlQualifiedName
                Get
                    Return _qnValue
                End Get
                Set(value As XmlQualifiedName)
                    ' _value is kept in step with the new name by writing its prefixed text
                    ' directly. Setting Nothing, or a name that cannot be written out, leaves
                    ' _value at its old text.
                    If Object.Equals(_qnValue, value) Then Exit Property
                    _qnValue = value
                    If Not _qnValue Is Nothing Then
                        Dim svalue As String = Nothing
                        If moduleXbrlGeneral.tryGetXmlQualifiedNameValue(svalue, _qnValue, scenarios.context.xbrl.xmlNamespaceManager, True) Then
                            _value = svalue
                        End If
                    End If
                End Set
            End Property

            ReadOnly Property valueIsXmlQualifedName As Boolean
                Get
                    Return Not qnValue Is Nothing
                End Get
            End Property

            ''' <summary>
            ''' Documentation as defined in the taxonomy with dei::documentation
            ''' </summary>
            ''' <returns>A classXbrlDocumentation value holding the taxonomies documentation of the concept's label.</returns>
            Public Property documentation As classXbrlDocumentation

            ''' <summary>
            ''' The identifier stack does not hold a reference to the enumerated object.
            ''' In order to increase performance of the search algorithm.
            ''' These bit indices are used to check whether a list of identifiable concepts contains another and by that,
            ''' is superior to another list.
            ''' </summary>
            Property bitIndex As Integer

            Sub New()

            End Sub

            Sub New(scenarios As classScenarios, xe As XElement)
                Me.scenarios = scenarios

                Me.dimension = moduleXbrlGeneral.xmlGetAttributeXmlQualifiedName(xe.Attribute("dimension"), scenarios.context.xbrl.xmlNamespaceManager, Nothing, True)
                Me.value = xe.Value
            End Sub

            ''' <summary>
            ''' A new scenario is always created, so callers can reuse the ByRef variable across
            ''' calls without list items sharing an object. value is set before the dimension is
            ''' checked. On failure with ThrowException False, the ByRef still holds the partial
            ''' scenario.
            ''' </summary>
            Shared Function tryGet(ByRef scenario As classScenario, scenarios As classScenarios, xe As XElement, Optional ThrowException As Boolean = True) As Boolean
                scenario = New classScenario
                scenario.scenarios = scenarios
                scenario.value = xe.Value
                If moduleXbrlGeneral.tryXmlGetAttributeXmlQualifiedName(scenario.dimension, xe.Attribute("dimension"), scenarios.context.xbrl.xmlNamespaceManager, Nothing, ThrowException) Then
                    Return True
                Else
                    If ThrowException Then
                        Throw New scenarioCreationException(xe)
                    End If
                    Return False
                End If
                
            End Function

            Function getXElement() As XElement
                Dim xeScenario As New XElement(xbrlSpec.xbrldi + "explicitMember")
                moduleXML.xmlSetAttributeXmlQualifiedName(xeScenario, "dimension", Me.dimension, scenarios.context.xbrl.xmlNamespaceManager, Nothing)
                xeScenario.Value = Me.value
                Return xeScenario
            End Function

            Sub add(child As classScenario)
                If children Is Nothing Then children = New List(Of classScenario)
                children.Add(child)
            End Sub

#Region "equals"

            ''' <summary>
            ''' The GetHashCode-function defines the behavior of the list.Contains(object)-statement.
            ''' 
            ''' At this point, I have to admit that I have no clue whether this function sufficiently handles all cases,
            ''' but it is used in different settings and so far provides reliable information.
            ''' </summary>
            ''' <returns>A int value that represent a unique identifier for the hash-keys of two compared objects.</returns>
            Public Overloads Shared Function GetHashCode(scenario As classScenario) As Integer
                ' Return Nothing from an Integer function yields 0, so a missing scenario hashes
                ' as 0.
                If scenario Is Nothing Then
                    Return Nothing
                Else
                    Return scenario.GetHashCode
                End If
            End Function

            ''' <summary>
            ''' Overwrite of the equals function comparing two objects of type classScenarios.classScenario.
            ''' </summary>
            ''' <param name="obj">The object to compare this object to.</param>
            ''' <returns>True if the objects pass all equals checks. False if not.</returns>
            Public Overrides Function Equals(obj As Object) As Boolean
                ' Nothing or another type is not equal. A scenario with a resolved qualified name
                ' never equals one holding plain text, even when the strings are identical.
                ' GetHashCode branches on the same flag, so equal scenarios hash alike.
                Dim rhsScenario As classScenario = TryCast(obj, classScenario)
                If rhsScenario Is Nothing Then Return False

                If Me.valueIsXmlQualifedName Then
                    'counterpart must be XmlQualifiedName too
                    If Not rhsScenario.valueIsXmlQualifedName Then Return False
                    Return Object.Equals(Me.dimension, rhsScenario.dimension) AndAlso _
                           Object.Equals(Me.qnValue, rhsScenario.qnValue)
                Else
                    'counterpart must be also no XmlQualifiedName
                    If rhsScenario.valueIsXmlQualifedName Then Return False
                    Return Object.Equals(Me.dimension, rhsScenario.dimension) AndAlso _
                           Object.Equals(Me.value, rhsScenario.value)
                End If

            End Function


            ''' <summary>
            ''' The GetHashCode-function defines the behavior of the list.Contains(object)-statement.
            ''' 
            ''' At this point, I have to admit that I have no clue whether this function sufficiently handles all cases,
            ''' but it is used in different settings and so far provides reliable information.
            ''' </summary>
            ''' <returns>A int value that represent a unique identifier for the hash-keys of two compared objects.</returns>
            Public Overrides Function GetHashCode() As Integer

                ' dimension must be set, and for text-valued scenarios value must be set too, or
                ' this throws NullReferenceException. XOR is order-free, so swapped inputs give
                ' the same hash but still compare unequal.
                If Me.valueIsXmlQualifedName Then
                    Return Me.dimension.GetHashCode Xor Me.qnValue.GetHashCode
                Else
                    Return Me.dimension.GetHashCode Xor Me.value.GetHashCode
                End If

            End Function

#End Region

            Public Overrides Function ToString() As String
                Return dimension.ToString() & "_" & value
            End Function
        End Class

        ''' <summary>
        ''' Returns a bit check of the objects to allow effective identification of (partly) matching contexts
        ''' </summary>
        Public ReadOnly Property bitCheck As classBitCheck
            Get
                Dim bcc As New classBitCheck(0)
                ' Each item contributes its bitIndex, and items never given one all share index 0.
                If Not items Is Nothing Then
                    For Each item As classScenario In items
                        bcc.add(item.bitIndex)
                    Next
                End If
                Return bcc
            End Get
        End Property


#End Region

#Region "get"

        Shared Function tryGet(ByRef scenarios As classScenarios, context As classXbrlContext, xElement As XElement,
            Optional throwException As Boolean = True) As Boolean

            Dim success As Boolean = False

            If Not xElement Is Nothing Then
                scenarios = New classScenarios
                scenarios.context = context

                Dim scenario As classScenario = Nothing

                Dim explicitMembers As List(Of XElement) = xElement.Elements(xbrlSpec.xbrldi + "explicitMember").ToList

                ' Only xbrldi:explicitMember children are read. A scenario element without any
                ' leaves items Nothing and returns False, although the ByRef has already received
                ' a new classScenarios. The result is True even if every member was skipped, which
                ' leaves an empty list.
                If explicitMembers.Count > 0 Then
                    scenarios.items = New List(Of classScenario)

                    For Each explicitMember As XElement In explicitMembers

                        If classScenario.tryGet(scenario, scenarios, explicitMember, throwException) Then
                            scenarios.items.Add(scenario)
                        End If

                    Next
                    success = True
                End If

            End If

            Return success

        End Function

#End Region

#Region "xml"

        Shared Function tryAddXElement(ByRef xeContext As XElement, scenarios As classScenarios) As Boolean

            If scenarios Is Nothing Then Return False
            ' No scenario element is written for missing or empty items, so an empty scenario is
            ' dropped on the next write.
            If scenarios.items Is Nothing OrElse scenarios.items.Count = 0 Then Return False

            Dim xeScenarios As New XElement(xbrlSpec.xbrli + "scenario")

            xeScenarios.Add((From item As classScenario In scenarios.items Select item.getXElement))

            xeContext.Add(xeScenarios)

            Return True
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Segments as defined in the XBRL Specification
    ''' </summary>
    Public Class classSegments

        Private context As classXbrlContext

#Region "Public properties"

        Property items As List(Of classSegments.classSegment)


        ''' <summary>
        ''' A class segment lists a certain entity's members related to the current report situation.
        ''' Tree-structures inside segments can therefore be different for each report and interpreted as an additional
        ''' set of parent-child relations in a report. The parent-child informaion will be representable via this tree structure.
        ''' </summary>
        Class classSegment


            Private _value As String
            Private segments As classSegments

            Public parent As classSegment
            Public children As List(Of classSegment)

            Public Enum enumType
                unknown = 0
                explicitMember
                typedMember
            End Enum

            Private _type As enumType
            Property type As enumType
                Get
                    Return _type
                End Get
                Set(value As enumType)
                    _type = value
                End Set
            End Property

            ''' <summary>
            ''' Dimensions as defined in the taxonomy with the xbrldi::dimension attribute of the segment
            ''' </summary>
            Private _dimension As XmlQualifiedName
            Property dimension As XmlQualifiedName
                Get
                    Return _dimension
                End Get
                Set(value As XmlQualifiedName)
                    _dimension = value
                End Set
            End Property

            ''' <summary>
            ''' Values as defined in the taxonomy the value between the segment markers
            ''' </summary>
            Property value As String
                Get
                    ' For explicit members the text comes from qValue rather than _value, so
                    ' qValue must be set before value is read. Typed and unknown members return
                    ' the raw text.
                    If type = enumType.explicitMember Then
                        Return qValue.ToString
                    Else
                        Return _value
                    End If
                End Get
                Set(value As String)
                    _value = value
                End Set
            End Property

            Private _qValue As Object
            ''' <summary>
            ''' QValues as defined in the taxonomy the value between the segment markers
            ''' </summary>
            Property qValue As Object
                Get
                    Return _qValue
                End Get
                Set(value As Object)
                    _qValue = value
                End Set
            End Property

            ''' <summary>
            ''' Documentation as defined in the taxonomy with dei::documentation
            ''' </summary>
            ''' <returns>A classXbrlDocumentation value holding the taxonomies documentation of the concept's label.</returns>
            Public Property documentation As classXbrlDocumentation

            ''' <summary>
            ''' The identifier stack does not hold a reference to the enumerated object.
            ''' In order to increase performance of the search algorithm.
            ''' These bit indices are used to check whether a list of identifiable concepts contains another and by that,
            ''' is superior to another list.
            ''' </summary>
            Property bitIndex As Integer

            Sub New()

            End Sub

            Sub New(segments As classSegments, xe As XElement, xmlNamespaceManager As XmlNamespaceManager)
                Me.segments = segments
                Me.dimension = moduleXbrlGeneral.xmlGetAttributeXmlQualifiedName(xe.Attribute("dimension"), segments.context.xbrl.xmlNamespaceManager, Nothing, True)
                ' type is still unknown here, so reading value on the next line returns the raw
                ' text just assigned. dimension is resolved with the document's namespace manager,
                ' and qValue with the one passed in.
                Me.value = xe.Value
                Me.qValue = moduleXML.getXmlQualifiedName(value, xmlNamespaceManager, Nothing)
            End Sub

            ''' <summary>
            ''' This overload always writes explicitMember whatever the type, using the namespace
            ''' manager passed in.
            ''' </summary>
            Function getXElement(xmlNamespaceManager As XmlNamespaceManager) As XElement
                Dim xeSegment As New XElement(xbrlSpec.xbrldi + "explicitMember")
                moduleXML.xmlSetAttributeXmlQualifiedName(xeSegment, "dimension", Me.dimension, xmlNamespaceManager, Nothing)
                xeSegment.Value = Me.value
                Return xeSegment
            End Function


            Shared Function tryGet(ByRef segment As classSegment, segments As classSegments, xe As XElement, Optional ThrowException As Boolean = True) As Boolean
                segment = New classSegment
                segment.segments = segments

                ' The type comes from the element name. Typed members must also have text that
                ' resolves as a qualified name. An unknown element name fails only after qValue
                ' and dimension were resolved, and without ThrowException the ByRef keeps the
                ' partial segment.
                If xe.Name = xbrlSpec.xbrldi + "explicitMember" Then
                    segment.type = classSegment.enumType.explicitMember
                ElseIf xe.Name = xbrlSpec.xbrldi + "typedMember" Then
                    segment.type = classSegment.enumType.typedMember
                Else
                    segment.type = classSegment.enumType.unknown
                End If
                If moduleXML.tryGetXmlQualifiedName(segment.qValue, xe.Value, segments.context.xbrl.xmlNamespaceManager, Nothing,
                                          ThrowException) Then
                    If moduleXbrlGeneral.tryXmlGetAttributeXmlQualifiedName(segment.dimension, xe.Attribute("dimension"),
                       segments.context.xbrl.xmlNamespaceManager, Nothing, ThrowException) Then
                        If Not segment.type = classSegment.enumType.unknown Then
                            Return True
                        End If
                    End If
                End If

                If ThrowException Then
                    Throw New segmentCreationException(xe)
                End If
                Return False

            End Function


            Function getXElement(Optional throwException As Boolean = True) As XElement
                Dim xeSegment As XElement

                If type = enumType.explicitMember Then
                    xeSegment = New XElement(xbrlSpec.xbrldi + "explicitMember")
                ElseIf type = enumType.typedMember Then
                    xeSegment = New XElement(xbrlSpec.xbrldi + "typedMember")
                Else
                    'throw error
                    xeSegment = Nothing
                    ' An unknown type throws segmentMemberTypeException when throwException is
                    ' True.
                    If throwException Then
                        Throw New segmentMemberTypeException(Me)
                    End If
                End If

                moduleXML.xmlSetAttributeXmlQualifiedName(xeSegment, "dimension", Me.dimension, segments.context.xbrl.xmlNamespaceManager, Nothing)
                If type = enumType.explicitMember Then
                    ' Explicit member text is converted back to prefixed form with the document's
                    ' namespace manager. Typed member text is written as stored.
                    xeSegment.Value = getXmlQualifiedNameValue(Me.qValue, segments.context.xbrl.xmlNamespaceManager, throwException)
                ElseIf type = enumType.typedMember Then
                    xeSegment.Value = Me.value
                End If

                Return xeSegment

            End Function

            Sub add(child As classSegment)
                If children Is Nothing Then children = New List(Of classSegment)
                children.Add(child)
            End Sub

#Region "equals"


            ''' <summary>
            ''' The GetHashCode-function defines the behavior of the list.Contains(object)-statement.
            ''' 
            ''' At this point, I have to admit that I have no clue whether this function sufficiently handles all cases,
            ''' but it is used in different settings and so far provides reliable information.
            ''' </summary>
            ''' <returns>A int value that represent a unique identifier for the hash-keys of two compared objects.</returns>
            Public Overloads Shared Function GetHashCode(segment As classSegment) As Integer
                ' Return Nothing from an Integer function yields 0, so a missing segment hashes as
                ' 0.
                If segment Is Nothing Then
                    Return Nothing
                Else
                    Return segment.GetHashCode
                End If
            End Function


            ''' <summary>
            ''' Overwrite of the equals function comparing two objects of type classSegments.classSegment.
            ''' </summary>
            ''' <param name="obj">The object to compare this object to.</param>
            ''' <returns>True if the objects pass all equals checks. False if not.</returns>
            Public Overrides Function Equals(obj As Object) As Boolean
                Dim rhsSegment As classSegment = TryCast(obj, classSegment)
                If rhsSegment Is Nothing Then Return False

                Return Object.Equals(Me.type, rhsSegment.type) AndAlso _
                       Object.Equals(Me.dimension, rhsSegment.dimension) AndAlso _
                       Object.Equals(Me.value, rhsSegment.value)

            End Function


            ''' <summary>
            ''' The GetHashCode-function defines the behavior of the list.Contains(object)-statement.
            ''' 
            ''' At this point, I have to admit that I have no clue whether this function sufficiently handles all cases,
            ''' but it is used in different settings and so far provides reliable information.
            ''' </summary>
            ''' <returns>A int value that represent a unique identifier for the hash-keys of two compared objects.</returns>
            Public Overrides Function GetHashCode() As Integer
                ' Equals also compares type, which the hash leaves out. Equal segments still hash
                ' alike, while segments differing only in type collide. dimension and value must
                ' be non-Nothing.
                Return Me.dimension.GetHashCode Xor Me.value.GetHashCode
            End Function


#End Region

            Public Overrides Function ToString() As String
                Return dimension.ToString() & "_" & value.ToString
            End Function

        End Class

        ''' <summary>
        ''' Returns a bit check of the objects to allow effective identification of (partly) matching contexts
        ''' </summary>
        Public ReadOnly Property bitCheck As classBitCheck
            Get
                Dim bcc As New classBitCheck(0)
                If Not items Is Nothing Then
                    For Each item As classSegment In items
                        bcc.add(item.bitIndex)
                    Next
                End If
                Return bcc
            End Get
        End Property

#End Region

#Region "get"


        Shared Function tryGet(ByRef segments As classSegments, context As classXbrlContext, xElement As XElement,
             Optional throwException As Boolean = True) As Boolean
            Dim success As Boolean = False

            If Not xElement Is Nothing Then
                segments = New classSegments
                segments.context = context
                Dim segment As classSegment = Nothing
                Dim explicitMembers As List(Of XElement) = xElement.Elements(xbrlSpec.xbrldi + "explicitMember").ToList

                ' Only explicitMember children are read, so typedMember entries in a loaded
                ' segment are not kept. Without any explicitMember, items stays Nothing and the
                ' result is False.
                If explicitMembers.Count > 0 Then
                    segments.items = New List(Of classSegment)

                    For Each explicitMember As XElement In explicitMembers

                        If classSegment.tryGet(segment, segments, explicitMember, throwException) Then
                            segments.items.Add(segment)
                        End If

                    Next
                    success = True
                Else
                    If Debugger.IsAttached Then Debugger.Break()
                End If
            End If

            Return success
        End Function

#End Region

#Region "xml"

        Shared Function tryAddXElement(ByRef xeContext As XElement, segments As classSegments) As Boolean

            If segments Is Nothing Then Return False
            If segments.items Is Nothing OrElse segments.items.Count = 0 Then Return False

            Dim xeSegments As New XElement(xbrlSpec.xbrli + "segment")

            ' getXElement(True) makes a segment of unknown type throw here instead of being
            ' skipped.
            xeSegments.Add((From item As classSegment In segments.items _
                            Select item.getXElement(True)))
            xeContext.Add(xeSegments)

            Return True

        End Function

#End Region

    End Class

#End Region

#Region "has functions"

    ''' <summary>
    ''' Indicator whether a given Context has a Scenario
    ''' </summary>
    Public ReadOnly Property hasScenarios As Boolean
        Get
            ' This is True whenever a scenarios object exists, even when its items are Nothing
            ' after loading a scenario element with no explicitMember.
            Return Not scenarios Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Indicator whether a given Context has Definitions on the segment level
    ''' </summary>
    Public ReadOnly Property hasSegments As Boolean
        Get
            Return Not segments Is Nothing
        End Get
    End Property

#End Region

#Region "Xml"

    Property xElement As XElement
        Get
            ' XAttribute rejects a Nothing value with ArgumentNullException, so id and
            ' identifierScheme must be set before the XML is read. The tree is built fresh on each
            ' call.
            Dim xeContext As New XElement(xbrlSpec.xbrli + "context", New XAttribute("id", id))
            Dim xeEntity As New XElement(xbrlSpec.xbrli + "entity", New XElement(xbrlSpec.xbrli + "identifier", identifierValue, _
                                                    New XAttribute("scheme", identifierScheme)))
            classSegments.tryAddXElement(xeEntity, segments)

            xeContext.Add(xeEntity)
            If Not period Is Nothing Then
                xeContext.Add(period.xElement)
            End If
            classScenarios.tryAddXElement(xeContext, scenarios)

            Return xeContext

        End Get
        Set(value As XElement)
            ' The identity fields are written to their backing fields and raise no
            ' PropertyChanged, while scenarios, segments and period go through their setters and
            ' do. A context without entity or identifier fails with NullReferenceException. A
            ' missing period throws only after id, identifier, scenarios and segments were already
            ' overwritten.
            _id = moduleXML.xmlGetAttributeString(value.Attribute("id"), "")
            Dim xeEntity As XElement = value.Element(xbrlSpec.xbrli + "entity")
            Dim xeIdentifier As XElement = xeEntity.Element(xbrlSpec.xbrli + "identifier")
            _identifierScheme = moduleXML.xmlGetAttributeString(xeIdentifier.Attribute("scheme"), "")
            _identifierValue = xeIdentifier.Value
            ' Passing a property ByRef copies its value in and assigns it back through the setter
            ' afterwards. PropertyChanged("scenarios") therefore fires on every load, and a
            ' context with no scenario element keeps the previous scenarios value instead of
            ' clearing it.
            classScenarios.tryGet(scenarios, Me, value.Element(xbrlSpec.xbrli + "scenario"))
            ' This uses the same copy-back, so a missing segment element keeps the earlier
            ' segments object. The segment is read from inside entity, while the scenario is read
            ' directly under context.
            classSegments.tryGet(segments, Me, xeEntity.Element(xbrlSpec.xbrli + "segment"))
            Dim xePeriod As XElement = value.Element(xbrlSpec.xbrli + "period")

            If Not xePeriod Is Nothing Then
                period = New classPeriod(xePeriod)
                period.xElement = xePeriod
            Else
                Throw New periodMissingException(value)
            End If
        End Set
    End Property

#End Region

#Region "period changed event"

    Public Event periodChanged As EventHandler(Of classPeriod)
    Private Sub period_propertyChanged(sender As Object, e As EventArgs)
        ' The event arguments are dropped, so periodChanged tells listeners which period changed
        ' but not which property. The context, not the period, is the sender.
        RaiseEvent periodChanged(Me, DirectCast(sender, classPeriod))
    End Sub

#End Region

#Region "Context Property Changed eventhandler"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

    End Sub

#End Region

#Region "Context contains"

    Function contains(child As classXbrlContext) As Boolean
        Return contains(Me, child)
    End Function

    ''' <summary>
    ''' Nesting looks only at the periods; entity, scenarios and segments play no part, so contexts
    ''' of different entities can contain each other.
    ''' </summary>
    Shared Function contains(parent As classXbrlContext, child As classXbrlContext) As Boolean
        If parent Is Nothing OrElse child Is Nothing Then
            Return False
        End If

        Return classPeriod.contains(parent.period, child.period)
    End Function

#End Region

#Region "getId"

    ''' <summary>
    ''' Returns the id of the context.
    ''' </summary>
    Function getId() As String

        Dim s As String = guessPeriodId(Me.period)
        If hasSegments Then
            s = stringAdd(s, Me.segments.ToString(), "_")
        End If
        Return s
    End Function

#End Region

    ''' <summary>
    ''' Returns a classScenarioBitCheck of this context or nothing.
    ''' </summary>
    ''' <returns>A scenario bitcheck if it exists or nothing.</returns>
    Public Function getScenariosBitCheck() As classBitCheck
        If scenarios Is Nothing Then
            Return Nothing
        Else
            Return scenarios.bitCheck
        End If
    End Function

    ''' <summary>
    ''' Returns a classSegmentBitCheck of this context or nothing.
    ''' </summary>
    ''' <returns>A scenario bitcheck if it exists or nothing.</returns>
    Public Function getSegmentsBitCheck() As classBitCheck
        If segments Is Nothing Then
            Return Nothing
        Else
            Return segments.bitCheck
        End If
    End Function


    ''' <summary>
    ''' Returns a classXbrlContextDatePair of this context or nothing.
    ''' </summary>
    ''' <returns>A context date pair if the this context has a period or nothing.</returns>
    Function getDatePair() As classDatePair
        ' Without a period the function ends without Return and so yields Nothing. Forever and
        ' unknown give a pair of two Nothing dates, and an instant is carried as the end date
        ' with no start.
        If Not IsNothing(period) Then
            If period.periodType = enumPeriodType.duration Then
                Return New classDatePair(period.startDate, period.endDate, False)
            ElseIf period.periodType = enumPeriodType.instant Then
                Return New classDatePair(Nothing, period.instant, False)
            Else
                Return New classDatePair(Nothing, Nothing, False)
            End If
        End If
    End Function

    Function CompareTo(other As classXbrlContext) As Integer Implements IComparable(Of classXbrlContext).CompareTo
        Return compareContexts(Me, other, False)
    End Function

    ''' <summary>
    ''' Add the context information to summarize all elements of one context in the output.
    ''' </summary>
    ''' <returns>A string.</returns>
    Public Overrides Function ToString() As String
        Return getPeriodTitle(Me.period, enumPeriodTitleStyle.hybridDurationStyle Or enumPeriodTitleStyle.oneLine, False)
    End Function

End Class
