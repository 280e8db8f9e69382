' Turns an XBRL taxonomy's presentation roles into spreadsheet tabs. classStatements builds one
' classStatement per role type, either from a parsed XBRL (presentation, calculation and
' definition links) or from saved XML. Each statement's FarPoint sheet holds line items in its row
' headers and era wrappers in its column headers, and cell values are read from and written to the
' instance's facts by line item and era. Every sheet's Tag points back to its classStatement,
' which is how the workbook handlers for active sheet, cell leave, selection and era events find
' the statement to act on. A sheet exists only after select, which creates it on demand and
' inserts it in number order. The nested classAxes and classAxisItem hold the dimension trees read
' from presentation links and round-trip them through XML.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports clXBRL
Imports FarPoint.Win.Spread.CellType

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Imports libCommon
Imports libCommon.moduleExtensions
Imports libCommon.moduleSysEnums
Imports libCommon.moduleWbGeneral
Imports libCommon.moduleXML

Public Class classStatements
    Inherits classWorkbook

    ''' <summary>
    ''' Owning instance; it supplies the eras, facts, name manager and concept lookups used
    ''' throughout. It must be assigned before initialize, which subscribes to its era events.
    ''' </summary>
    Public instance As classInstance

    ''' <summary>
    ''' All statements known to the workbook, shown or not; only selected ones have a sheet in
    ''' wb.Sheets.
    ''' </summary>
    Public statements As List(Of classStatement)

    ''' <summary>
    ''' When True, era check changes go to every sheet rather than only the active one; see
    ''' eraCheckedChanged.
    ''' </summary>
    Private _synchronizeEras As Boolean = False
    ''' <summary>
    ''' Raised from wb_LeaveCell when the cursor moves into a column whose header holds an era.
    ''' </summary>
    Public Event selectedEraChanged As EventHandler(Of classEras.classEra)
    Public Event selectedErasChanged As EventHandler(Of List(Of classEras.classEra))
    ''' <summary>
    ''' Raised on every grid selection change without data; listeners read the selection through
    ''' tryGetSelectedLineItems.
    ''' </summary>
    Public Event selectedLineItemsChanged As EventHandler(Of EventArgs)
    Public Event lineItemsChanged As EventHandler(Of List(Of classLineItem))

    Public Overloads Property xElement As XElement
        Get
            ' Starts from the base workbook element and appends a single statements child, so the
            ' saved form is the workbook settings plus each statement's own element.
            Dim xeWorkbook As XElement = MyBase.xElement

            Dim xeStatements As New XElement(applicationNamespace + "statements")

            For Each statement In statements
                xeStatements.Add(statement.xElement)
            Next

            xeWorkbook.Add(xeStatements)

            Return xeWorkbook
        End Get
        Set(value As XElement)

            ' The base part is restored first; the statement list is then rebuilt from scratch, so
            ' a missing value or missing statements element leaves an empty list rather than stale
            ' statements.
            MyBase.xElement = value

            statements = New List(Of classStatement)

            Dim xeStatements As XElement

            If Not IsNothing(value) Then

                xeStatements = value.Element(applicationNamespace + "statements")

                If Not IsNothing(xeStatements) Then

                    For Each xeStatement As XElement In xeStatements.Elements(applicationNamespace + "statement")
                        ' Each statement is rebuilt with this object as parent, so its later sheet
                        ' and fact lookups resolve through this workbook.
                        statements.Add(New classStatement(Me, xeStatement))
                    Next

                End If

            End If

        End Set
    End Property

    Public ReadOnly Property selectedEras As List(Of classEras.classEra)
        Get
            Dim eras As List(Of classEras.classEra) = Nothing

            ' With no active sheet an empty list is returned instead of Nothing, so callers can
            ' iterate without a check.
            If IsNothing(wb.ActiveSheet) Then
                eras = New List(Of classEras.classEra)
            Else
                ' Relies on every sheet's Tag holding its classStatement, which initializeWs sets.
                eras = CType(wb.ActiveSheet.Tag, classStatement).selectedEras
            End If

            Return eras
        End Get
    End Property

    Public Property synchronizeEras As Boolean
        Get
            Return _synchronizeEras
        End Get
        Set(value As Boolean)
            _synchronizeEras = value
            If _synchronizeEras AndAlso wb.ActiveSheet IsNot Nothing Then
                Dim statement As classStatement = wb.ActiveSheet.Tag
            End If
        End Set
    End Property

    Private Sub wb_ActiveSheetChanged(sender As Object, e As EventArgs) Handles wb.ActiveSheetChanged
        Dim ws As classWorksheet = Nothing
        ' Keeps the formula helper pointed at the sheet now on top, so formula editing acts on the
        ' visible statement.
        If Me.tryGetActiveWorksheet(ws) Then
            wsFormulaHelper.worksheet = ws
        End If
    End Sub

    Sub New(instance As classInstance, xElement As XElement)

        ' Instance has to be set before initialize, because initialize subscribes to
        ' instance.eras.
        Me.instance = instance

        Me.initialize()

        statements = New List(Of classStatement)
        ' The list is created before the setter runs; the setter then replaces it with the
        ' statements read from the XML.
        Me.xElement = xElement

    End Sub

    Sub New(instance As classInstance, xbrl As classXbrl)

        ' A Static local in an instance constructor belongs to this object, so it records HResults
        ' the user chose to ignore for the rest of this loop over role types. Plain Exception
        ' objects share one HResult, so ticking the box for one plain Exception also silences
        ' every later one.
        Static ignoredErrorHResults As New List(Of Integer)

        Me.instance = instance

        Me.initialize()

        Dim statement As classStatement = Nothing
        statements = New List(Of classStatement)

        ' Decimals and units per concept are computed once here and handed to each statement,
        ' which copies them onto its matching line items.
        Dim dicDecimalsAndUnits = instance.facts.getFactConceptUnitDecimalDictionary(xbrl, False)

        ' presentationLinks, calculationLinks, definitionLinks
        Dim calLinkbase As classXbrlLinkbase = Nothing
        Dim defLinkbase As classXbrlLinkbase = Nothing
        Dim preLinkbase As classXbrlLinkbase = Nothing

        ' Calculation and definition linkbases are optional: when a lookup fails the variable
        ' stays Nothing and each statement gets Nothing for that link.
        xbrl.tryGetLinkbaseByRefRole(calLinkbase, xbrlSpec.getXNamespace("roleCalculationLinkbaseRef").NamespaceName)
        xbrl.tryGetLinkbaseByRefRole(defLinkbase, xbrlSpec.getXNamespace("roleDefinitionLinkbaseRef").NamespaceName)

        ' Without a presentation linkbase no statement is built and the list stays empty.
        If xbrl.tryGetLinkbaseByRefRole(preLinkbase, xbrlSpec.getXNamespace("rolePresentationLinkbaseRef").NamespaceName) Then

            ' One statement is attempted for each role type declared in the schema annotations;
            ' the loop keeps going after a failure so one broken role does not stop the others.
            For Each annotation In xbrl.xbrlSchema.annotations

                For Each roleType In annotation.appInfo.roleTypes

                    Try

                        Dim preLink As classXbrlLinkbase.classXbrlLink = Nothing

                        ' A role type without a presentation link raises an exception below, which
                        ' the handler reports like any other failure.
                        If preLinkbase.tryGetLink(preLink, roleType.roleURI) Then

                            ' Only the first link with the same role URI is used from each
                            ' optional linkbase.
                            Dim calLink = If(calLinkbase Is Nothing, Nothing, calLinkbase.getLinks(roleType.roleURI).FirstOrDefault)
                            Dim defLink = If(defLinkbase Is Nothing, Nothing, defLinkbase.getLinks(roleType.roleURI).FirstOrDefault)

                            ' If the statement constructor throws (for example on an invalid role
                            ' URI), Add is skipped and the role gets no statement.
                            statement = New classStatement(Me, xbrl, roleType, preLink, calLink, defLink, dicDecimalsAndUnits)

                            Me.statements.Add(statement)


                            Console.WriteLine("New classStatement:{0} type:{1}",
                                              roleType.roleURI,
                                              statement.presentationType)

                        Else

                            Throw New Exception("usedOn link:presentationLink missing")

                        End If

                    Catch ex As Exception

                        ' Each error is shown in a task dialog unless its HResult was ignored
                        ' earlier; ticking the checkbox adds the HResult to the ignored list for
                        ' later roles.
                        If Not ignoredErrorHResults.Contains(ex.HResult) Then

                            Dim taskDialog As New classTaskDialog(ex)

                            With taskDialog

                                .CheckBoxText = "Ignore this error for now"

                                .EnableCheckBox = True

                                .ExpandedByDefault = True

                                .Show()

                                If .CheckBoxChecked Then
                                    ignoredErrorHResults.Add(ex.HResult)
                                End If

                            End With

                        End If

                    End Try

                Next

            Next

        End If

    End Sub

    Private Sub initialize()

        ' Order matters: the base workbook is set up first, then the statement context menus
        ' replace the defaults, then the era events are hooked up.
        MyBase.initialize()

        Me.refreshContextMenus()

        ' Era check and select events from the instance's era list drive column changes on the
        ' statement sheets.
        AddHandler instance.eras.eraCheckedChanged, AddressOf eraCheckedChanged
        AddHandler instance.eras.eraSelected, AddressOf eraSelected

    End Sub

    Private Sub eraCheckedChanged(sender As Object, e As Boolean)

        ' The sender is the era whose check state changed; e is True when it was checked.
        Dim era = TryCast(sender, classEras.classEra)

        ' In synchronized mode every sheet gets the same column change, so all statements show the
        ' same periods; otherwise only the active sheet changes.
        If Me.synchronizeEras Then
            For Each ws In Me.wb.Sheets
                Dim statement As classStatement = ws.tag
                statement.eraCheckedChanged(era, e)
            Next
        Else
            ' Nothing to update when no sheet is shown.
            If IsNothing(wb.ActiveSheet) Then Return
            Dim statement As classStatement = wb.ActiveSheet.Tag
            statement.eraCheckedChanged(era, e)
        End If

    End Sub

    Private Sub eraSelected(sender As Object, e As classEras.classEra)

        ' Only the active sheet moves its cursor to the selected era's column.
        If IsNothing(wb.ActiveSheet) Then Return
        Dim statement As classStatement = wb.ActiveSheet.Tag
        statement.eraSelected(sender, e)

    End Sub

    Public Function tryGetActiveStatement(ByRef statement As classStatement) As Boolean

        ' Returns False only when no sheet is active; the statement comes from the sheet Tag and
        ' is not checked for Nothing.
        If wb.ActiveSheet IsNot Nothing Then
            statement = wb.ActiveSheet.Tag
            Return True
        Else
            Return False
        End If

    End Function

    Public Function getWsStatements() As List(Of classStatement)

        Dim statements As New List(Of classStatement)

        ' Follows the visible tab order, unlike the statements field, which also holds unselected
        ' statements in load order.
        For Each ws In wb.Sheets
            statements.Add(ws.Tag)
        Next

        Return statements

    End Function

    Public Sub insert(statement As classStatement)

        ' The sheet is created and filled only the first time; a statement that was deselected and
        ' reselected reuses its existing sheet.
        If IsNothing(statement.ws) Then
            statement.initializeWs()
            statement.refreshWs()
        End If

        ' Keeps the tabs sorted by statement number: the sheet goes in front of the first tab
        ' whose number is greater. Example: tabs numbered 1 and 3, inserting 2 puts it at index 1.
        For i = 0 To wb.Sheets.Count - 1

            Dim dest As classStatement = wb.Sheets(i).Tag

            If statement.number < dest.number Then
                wb.Sheets.Insert(i, statement.ws)
                Exit For
            End If

        Next

        ' The sheet still has no FpSpread only when the loop inserted nothing, meaning its number
        ' is not below any existing tab; it is then appended at the end.
        If statement.ws.FpSpread Is Nothing Then
            wb.Sheets.Add(statement.ws)
        End If

        wb.ActiveSheet = statement.ws

        ' Sizes rows and columns once the sheet is in the workbook and active.
        statement.optimize(True)

    End Sub

    Private Sub wb_LeaveCell(sender As Object, e As LeaveCellEventArgs) Handles wb.LeaveCell

        ' Only a move into a different, real column can change the era; moves within a column or
        ' to column -1 are ignored.
        If e.Column = e.NewColumn OrElse e.NewColumn <= -1 Then Exit Sub

        Dim statement As classStatement = Nothing
        If tryGetActiveStatement(statement) Then

            Dim wsEra As classEras.classWsEra = Nothing
            ' Columns without an era wrapper in the header raise nothing.
            If statement.tryGetWsEra(wsEra, e.NewColumn) Then

                RaiseEvent selectedEraChanged(Me, wsEra.era)

            End If

        End If

    End Sub

    Private Sub wb_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles wb.SelectionChanged
        RaiseEvent selectedLineItemsChanged(Me, New EventArgs)
    End Sub

    Private Sub refreshContextMenus()

        ' create new classWbContextmenu 

        cmRow = New classWbContextMenu("cmStatementsRow", Nothing)
        ' Row menu: line item actions; the first argument is the key the menu reports when an
        ' entry is chosen.
        With cmRow
            .add("newLineItem", "", "Add a new line item", "", False, My.Resources.svgNew)
            .add("editLineItem", "", "Edit line item", "", False, My.Resources.svgEdit)
            .add("removeLineItem", "", "Remove line item", "", False, My.Resources.svgRemove)
        End With

        cmColumn = New classWbContextMenu("cmStatementsColumn", Nothing)
        ' Column menu: the columns are eras, so these entries add, edit or remove periods.
        With cmColumn
            .add("newEra", "", "Add a new period", "", False, My.Resources.svgNew)
            .add("editEra", "", "Edit period", "", False, My.Resources.svgEdit)
            .add("removeEra", "", "Remove period", "", False, My.Resources.svgRemove)
        End With

        ' The cell menu is created with no entries.
        cmCell = New classWbContextMenu("cmStatementsCell", Nothing)

    End Sub

    Public Function getStats(Optional detailed As Boolean = True) As XElement

        Dim statementsElement As New XElement("statements")
        ' The count covers every statement, shown or not.
        xmlSetAttributeInteger(statementsElement, "statementsCount", Me.statements.Count, 0)

        ' Add details of statements to XML file
        If detailed Then
            ' Each statement adds its own element; with detailed set, line item details are
            ' included too.
            statementsElement.Add(From statement In statements
                                  Select statement.getStats(detailed))
        End If

        Return statementsElement

    End Function

    ''' <summary>
    ''' One XBRL presentation role shown as one worksheet. Rows come from line items (each row
    ''' header cell holds its classLineItem), columns from eras (each column header cell holds a
    ''' classWsEra), and cell values come from the instance's facts keyed by line item concept and
    ''' era.
    ''' </summary>
    Public Class classStatement
        Inherits classWorksheet
        Implements IComparable(Of classStatement)
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Parent collection; the code reaches the workbook, the instance and the shared cell types
        ''' through it.
        ''' </summary>
        Public statements As classStatements

        ''' <summary>
        ''' Statement number taken from the role definition; it orders the tabs and drives
        ''' CompareTo.
        ''' </summary>
        Private _number As Single
        Private _shortTitle As String
        Private _longTitle As String
        ''' <summary>
        ''' Lazy cache for uniqueConcepts.
        ''' </summary>
        Private _uniqueConcepts As List(Of classConcepts.classConcept)

        Public dicConceptDefaultDecimals As Dictionary(Of classConcepts.classConcept, Double)

        Private activated As Boolean
        Private argumentRowIndex As Integer

#Region "Properties"

        ''' <summary>
        ''' Set together with number and shortTitle when a role definition is parsed, and written
        ''' back through classXbrlRoleTypeDefinition.combine.
        ''' </summary>
        Public Property presentationType As enumPresentationType

        Public Property number As Single
            Get
                Return _number
            End Get
            Set(value As Single)
                _number = value
                ' CallerMemberName fills in "number", so listeners receive the property name
                ' without it being typed here.
                notifyPropertyChanged()
            End Set
        End Property

        Public Property shortTitle As String
            Get
                Return _shortTitle
            End Get
            Set(value As String)
                _shortTitle = value
                notifyPropertyChanged()
            End Set
        End Property

        Public Property longTitle As String
            Get
                Return _longTitle
            End Get
            Set(value As String)
                _longTitle = value
                notifyPropertyChanged()
            End Set
        End Property

        Public Property id As String

        Public Property roleUri As Uri

        ''' <summary>
        ''' Qualified names from the usedOn elements of the role type; only names the name manager
        ''' resolves end up here.
        ''' </summary>
        Public Property usedOns As New List(Of qName)

        ''' <summary>
        ''' Starts as the short title and is made unique against the workbook in initializeWs before
        ''' it is given to the sheet.
        ''' </summary>
        Public Property sheetName As String

        ''' <summary>
        ''' Nothing when the saved XML has no scenario element; statements built from XBRL never set
        ''' it.
        ''' </summary>
        Public Property scenarios As classAxes

        Public Property segments As classAxes

        ''' <summary>
        ''' The line items in their model order; the rowIndex of each line item decides its sheet
        ''' row in refreshWs.
        ''' </summary>
        Public Property lineItems As List(Of classLineItem)

        ''' <summary>
        ''' Persisted through xeRoleType's selected attribute; select sets it and adds or removes
        ''' the sheet.
        ''' </summary>
        Public Property selected As Boolean

        Public Property sortOrder As classEras.enumSortOrder

        Public Property rowHeaderWidth As Integer

        Public Property rowHeaderWidthOptimized As Boolean

        ''' <summary>
        ''' The only optimization flag that starts True.
        ''' </summary>
        Public Property columnHeaderHeightOptimized As Boolean = True

        Public Property columnsOptimized As Boolean

        Public ReadOnly Property uniqueConcepts As List(Of classConcepts.classConcept)
            Get
                ' Built on first read from the concepts of lineItems, duplicates removed, first
                ' occurrence order kept; nothing in this class clears the cache, so it reflects
                ' lineItems as they were at that first read.
                If _uniqueConcepts Is Nothing Then _uniqueConcepts = lineItems.Select(
                    Function(lineItem)
                        Return lineItem.concept
                    End Function).
                    Distinct.
                    ToList
                Return _uniqueConcepts
            End Get
        End Property

#Region "Eras"

        ''' <summary>
        ''' Eras shown as columns, in column order; refreshEraColumnIndexes rebuilds it from the
        ''' sheet headers after every column change.
        ''' </summary>
        Public Property selectedEras As List(Of classEras.classEra)

#End Region

#End Region

#Region "xml"

        Public Overloads Property xElement As XElement
            Get
                ' Saves identity and sheet name only; presentation type, number and title travel
                ' through xeRoleType's definition instead.
                Dim xeStatement = New XElement(applicationNamespace + "statement",
                                               New XAttribute("id", id),
                                               New XAttribute("sheetName", sheetName),
                                               New XAttribute("roleUri", roleUri))

                ' scenarios and segments
                If Not scenarios Is Nothing Then
                    ' The axes element is named after its type, scenario or segment, which is what
                    ' the setter and classAxes.tryGet look for.
                    xeStatement.Add(scenarios.xElement)
                End If

                If Not segments Is Nothing Then
                    xeStatement.Add(segments.xElement)
                End If

                ' lineItems
                xeStatement.Add(From lineItem In If(lineItems, New List(Of classLineItem))
                                Select xeLineItem = lineItem.xElement)

                Return xeStatement
            End Get

            Set(value As XElement)

                'basic attributes
                id = xmlGetAttributeString(value.Attribute("id"), "")
                ' Missing attributes fall back to an empty string, or to Nothing for the URI.
                sheetName = xmlGetAttributeString(value.Attribute("sheetName"), "")
                roleUri = xmlGetAttributeUri(value.Attribute("roleUri"), Nothing)

                ' Scenarios and segments
                scenarios = classAxes.tryGet(Me, value.Element(applicationNamespace + "scenario"))
                segments = classAxes.tryGet(Me, value.Element(applicationNamespace + "segment"))

                ' lineItems
                lineItems = (From xeLineItem In value.Elements(applicationNamespace + "lineItem")
                             Select New classLineItem(Me, xeLineItem)).ToList

            End Set
        End Property

        ''' <summary>
        ''' Reconstruct xbrl element from statement properties
        ''' </summary>
        Public Overloads Property xeRoleType As XElement
            Get

                ' Rebuilds an XBRL link:roleType from the statement: id, roleURI, a definition
                ' combined from type, number and short title, one usedOn per resolvable qName,
                ' plus the application's own selected and shortTitle attributes.
                Dim xeRole = New XElement(xbrlSpec.link + "roleType")

                xeRole.SetAttributeValue("id", id)
                xeRole.SetAttributeValue("roleURI", roleUri)

                Dim xeDefinition = New XElement(xbrlSpec.link + "definition")

                ' The setter below parses this same text back into presentationType, number and
                ' shortTitle, so the two must stay in step.
                xeDefinition.Value = classXbrlRoleTypeDefinition.combine(presentationType,
                                                                         number,
                                                                         shortTitle)

                xeRole.Add(xeDefinition)

                For Each usedOnName In usedOns

                    Dim usedOn As String = Nothing
                    ' qNames the name manager cannot turn into a value are left out silently.
                    If statements.instance.nameManager.tryGetQNameValue(usedOn, usedOnName) Then
                        xeRole.Add(New XElement(xbrlSpec.link + "usedOn", usedOn))
                    End If

                Next

                xeRole.SetAttributeValue(applicationNamespace + "selected", xmlSetAttributeBoolean(selected, True))
                xeRole.SetAttributeValue(applicationNamespace + "shortTitle", shortTitle)

                Return xeRole

            End Get
            Set(value As XElement)

                'basic attributes
                id = xmlGetAttributeString(value.Attribute("id"), "")
                roleUri = xmlGetAttributeUri(value.Attribute("roleURI"), Nothing)

                ' Properties passed ByRef are written back by VB after the call, so parse fills
                ' presentationType, number and shortTitle directly; a missing definition element
                ' is parsed as an empty string.
                classXbrlRoleTypeDefinition.parse(If(CType(value.Element(xbrlSpec.link + "definition"), String), ""),
                                                  presentationType,
                                                  number,
                                                  shortTitle)

                For Each xeUsedOn As XElement In value.Elements(xbrlSpec.link + "usedOn")

                    Dim usedOnName As qName = Nothing
                    ' usedOns is not cleared first, so loading into an existing statement appends
                    ' to its list; unresolvable names are skipped.
                    If statements.instance.nameManager.tryGetQName(usedOnName, xeUsedOn.Value) Then usedOns.Add(usedOnName)

                Next

                ' Missing selected attribute means not selected.
                selected = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + "selected"), False)

            End Set
        End Property

        Sub New(statements As classStatements, xElement As System.Xml.Linq.XElement)

            ' The base worksheet gets the parent first; the xElement setter then fills the
            ' statement's data.
            MyBase.New(statements)
            Me.statements = statements
            Me.xElement = xElement

        End Sub

        Sub New(statements As classStatements, xbrl As classXbrl, roleType As classXbrlSchema.classAnnotation.classAppInfo.classRoleType, preLink As classXbrlLinkbase.classXbrlLink, calLink As classXbrlLinkbase.classXbrlLink, defLink As classXbrlLinkbase.classXbrlLink, dicDecimalsAndUnits As Dictionary(Of classConcepts.classConcept, classFactConceptUnitDecimal))

            MyBase.New(statements)

            ' The role definition text supplies presentationType, number and shortTitle through
            ' ByRef write-back, so these must be set before sheetName copies shortTitle below.
            classXbrlRoleTypeDefinition.parse(roleType.definition,
                                              presentationType,
                                              number,
                                              shortTitle)

            Me.statements = statements
            Me.id = roleType.id
            Me.sheetName = shortTitle

            ' New Uri throws for text that is not an absolute URI; the calling loop in
            ' classStatements catches it and reports it.
            Me.roleUri = New Uri(roleType.roleURI)

            ' The caller already checked the link, but the constructor enforces the rule itself
            ' with a statement-specific exception.
            If preLink Is Nothing Then Throw New statementLinkMissingException(Me)

            Dim decimalsAndUnit As classFactConceptUnitDecimal = Nothing

            ' Line items, with their rows and levels, come from the presentation link tree.
            lineItems = moduleInstance.getLineItems(Me, xbrl, preLink)

            ' Calculation arcs are parsed after the line items exist; calLink may be Nothing when
            ' the taxonomy has no calculation link for this role.
            Call classFormulas.parseXbrl(Me, xbrl, calLink)

            For Each lineItem In lineItems
                ' Concepts with no entry in the dictionary keep their existing decimals and unit.
                If dicDecimalsAndUnits.TryGetValue(lineItem.concept, decimalsAndUnit) Then
                    lineItem._decimals = decimalsAndUnit.decimals
                    lineItem._unit = decimalsAndUnit.unit

                End If

            Next

            ' Only segment axes are read from the presentation link, with strict checking and
            ' exceptions turned off so unresolved names are skipped; scenarios stay Nothing.
            segments = New classAxes(Me, classAxes.enumType.segment)
            segments.mergePresentationLink(preLink, xbrl, False, False)

        End Sub

#End Region

        Public Function tryGetSelectedLineItem(ByRef lineItem As classLineItem) As Boolean

            Dim result As Boolean = False

            If ws.SelectionCount > 0 Then
                ' Uses the most recent selection range and only its top row.
                Dim selectedRange = ws.GetSelection(ws.SelectionCount - 1)
                result = Me.tryGetLineItem(lineItem, selectedRange.Row)
            End If

            Return result

        End Function

        Public Function tryGetSelectedLineItems(ByRef lineItems As List(Of classLineItem)) As Boolean

            Dim result As Boolean = False

            Dim lineItem As classLineItem = Nothing

            ' Returns True whenever anything is selected, even if no selected row has a line item;
            ' with no selection lineItems keeps its incoming value.
            If ws.SelectionCount > 0 Then

                lineItems = New List(Of classLineItem)

                For i = 0 To ws.SelectionCount - 1

                    Dim selectedRange = ws.GetSelection(i)

                    ' Every row of every range is visited, so overlapping ranges add the same line
                    ' item more than once.
                    For j = selectedRange.Row To selectedRange.Row + selectedRange.RowCount - 1
                        If Me.tryGetLineItem(lineItem, j) Then lineItems.Add(lineItem)
                    Next

                Next

                result = True

            End If

            Return result

        End Function

#Region "Range groups (rows)"

        Public Sub refreshRangeGroups()

            ' Groups are rebuilt from scratch: all existing row groups are removed, then each
            ' top-level run of rows is grouped by line item level.
            Dim rowIndex As Integer = 0

            ' Remove range groups
            removeRangeGroups(ws, -1, True)

            While rowIndex < ws.RowCount
                ' setRangeGroups advances rowIndex past the whole run it handled, so the loop ends
                ' when every row has been handled.
                setRangeGroups(rowIndex, 0)
            End While

        End Sub

        ''' <summary>
        ''' Treats the row at rowIndex as a header at the given level and groups the following rows
        ''' whose level is deeper, recursing for each deeper run. Each row header is expected to
        ''' hold a classLineItem. Example for levels 0,1,1,2,2,1,0 from row 0: the rows at level 2
        ''' make the nested call AddRangeGroup(2, 2, True), the outer call adds AddRangeGroup(0, 5,
        ''' True), and the last row gets no group because nothing follows it.
        ''' </summary>
        Private Sub setRangeGroups(ByRef rowIndex As Integer, level As Integer)

            Dim firstRow = rowIndex
            rowIndex += 1
            level += 1

            While rowIndex < ws.RowCount

                Dim lineItem As classLineItem = CType(ws.RowHeader.Cells(rowIndex, 0).Value, classLineItem)

                If lineItem.level < level Then Exit While
                ' Stepping back one row makes the previous row the header of the deeper run; the
                ' recursive call leaves rowIndex on the first row that is no longer deeper, which
                ' this loop then re-examines.
                If lineItem.level > level Then
                    rowIndex -= 1
                    setRangeGroups(rowIndex, level)
                    Continue While
                End If

                rowIndex += 1

            End While

            ' The header row itself is not counted: rowIndex - firstRow - 1 rows follow it inside
            ' the run.
            Dim rowCount As Integer = rowIndex - firstRow - 1

            If rowCount > 0 Then ws.AddRangeGroup(firstRow, rowCount, True)

        End Sub

        Public Sub rangeGroupChange(add As Boolean)

            For Each r In ws.GetSelections

                ' Ranges without rows, such as column selections, are skipped.
                If r.RowCount <= 0 Then Continue For

                If add Then

                    ' Add rangeGroup

                    If tryAddRangeGroup(ws, r.Row, r.RowCount, True, False, True) Then

                        ' The first selected row stays as the group header; only the rows below it
                        ' change level, so refreshRangeGroups rebuilds the same grouping from the
                        ' levels later.
                        For rowIndex = r.Row + 1 To r.Row + r.RowCount - 1
                            Dim lineItem = getLineItem(rowIndex)
                            lineItem.level += 1
                        Next

                    End If

                Else

                    ' Remove rangeGroup

                    If tryRemoveRangeGroup(ws, r.Row, r.RowCount, True) Then

                        ' The reverse of the add case: the rows below the first lose one level
                        ' once the group is removed.
                        For rowIndex = r.Row + 1 To r.Row + r.RowCount - 1
                            Dim lineItem = getLineItem(rowIndex)
                            lineItem.level -= 1
                        Next

                    End If

                End If

            Next

        End Sub

#End Region

        Public Sub [select](selected As Boolean, Optional selectedEras As List(Of classEras.classEra) = Nothing)

            Me.selected = selected

            ' Keeps the current eras when none are passed, and never leaves selectedEras as
            ' Nothing, since refreshWs and the era handlers read it.
            If Not IsNothing(selectedEras) Then Me.selectedEras = selectedEras
            If IsNothing(Me.selectedEras) Then Me.selectedEras = New List(Of classEras.classEra)

            If selected Then
                Dim count = statements.wb.Sheets.Count
                ' insert creates the sheet if needed, places it in number order and activates it.
                statements.insert(Me)
                statements.activeWorksheet = Me
            Else
                If Not Me.ws Is Nothing Then

                    ' Only the sheet leaves the workbook; ws stays on the statement, so a later
                    ' select reuses it with its rows intact.
                    statements.wb.Sheets.Remove(ws)

                End If
            End If

        End Sub

        Public Sub eraCheckedChanged(era As classEras.classEra, checked As Boolean)

            Dim column As Integer = 0

            If checked Then

                addEra(era)

            Else

                ' Runs from right to left so removing a column does not shift the columns still to
                ' be checked; every column showing this era is removed.
                For column = ws.ColumnCount - 1 To 0 Step -1

                    Dim wsEra = TryCast(ws.ColumnHeader.Cells(0, column).Value, classEras.classWsEra)

                    If Not IsNothing(wsEra) AndAlso Equals(wsEra.era, era) Then
                        ws.RemoveColumns(column, 1)
                    End If
                Next

            End If

            ' Column positions change in both branches, so indexes and selectedEras are rebuilt
            ' from the headers.
            refreshEraColumnIndexes()

        End Sub

        Public Sub eraSelected(sender As Object, e As classEras.classEra)

            ' Moves the cursor to the era's column on the current row; every column header must
            ' hold a classWsEra, and the first match wins.
            For column = 0 To ws.ColumnCount - 1

                Dim wsEra = CType(ws.ColumnHeader.Cells(0, column).Value, classEras.classWsEra)

                If Equals(e, wsEra.era) Then
                    ws.SetActiveCell(ws.ActiveCell.Row.Index, column)
                    Exit Sub
                End If
            Next

        End Sub

        Private Sub addEra(era As classEras.classEra)

            Dim column As Integer

            Dim eraAdded = False

            ' Updates are suspended until the new column is filled and sized, then resumed.
            wsDataModel.suspendUpdate()

            Dim wsEra As classEras.classWsEra

            ' Columns are kept in era order: the new era goes in front of the first column whose
            ' era compares greater. Example: columns for eras e1 and e3, adding e2 gives CompareTo
            ' 1 at column 1, so a column is inserted at 1. The test is for exactly 1, as returned
            ' by the era comparison.
            For column = 0 To ws.ColumnCount - 1
                wsEra = CType(ws.ColumnHeader.Cells(0, column).Value, classEras.classWsEra)
                If wsEra.era.CompareTo(era) = 1 Then
                    ws.AddColumns(column, 1)
                    eraAdded = True
                    Exit For
                End If
            Next

            ' No greater era found (or no columns at all), so the column is appended at the end.
            If Not eraAdded Then
                ws.ColumnCount += 1
                column = ws.ColumnCount - 1
            End If

            wsEra = New classEras.classWsEra(Me, era, column)

            ' setLocks runs before the wrapper goes into the header.
            wsEra.setLocks()

            ws.ColumnHeader.Cells(0, column).Value = wsEra

            ' Inserting a column shifts the ones to its right, so their stored indexes are
            ' refreshed before cell values are loaded.
            refreshEraColumnIndexes()

            ' Row and row count of -1 stand for all rows of the new column.
            wsDataModel.refreshCellValues(New Model.CellRange(-1, column, -1, 1))

            optimize(False)

            wsDataModel.resumeUpdate()

            ' After the update resumes the cursor moves to the new period on the current row.
            ws.SetActiveCell(ws.ActiveCell.Row.Index, column)

        End Sub

        Public Sub refreshEraColumnIndexes()

            Dim wsEra As classEras.classWsEra = Nothing

            ' Rebuilt in column order, so selectedEras always matches the left-to-right order on
            ' the sheet; columns without an era are skipped.
            selectedEras = New List(Of classEras.classEra)

            For column As Integer = 0 To ws.ColumnCount - 1

                If tryGetWsEra(wsEra, column) Then
                    wsEra.columnIndex = column
                    selectedEras.Add(wsEra.era)
                End If

            Next

        End Sub

        Public Function getLineItems() As classLineItem()

            ' Array size comes from the sheet, so an empty sheet gives a zero-length array; rows
            ' without a line item hold Nothing.
            Dim lineItems(ws.RowCount - 1) As classLineItem

            For rowIndex As Integer = 0 To ws.RowCount - 1
                lineItems(rowIndex) = ws.RowHeader.Cells(rowIndex, 0).Value
            Next

            Return lineItems

        End Function

#Region "Worksheet"

        Friend Overloads Sub initializeWs()

            MyBase.initializeWs()

            AddHandler ws.PropertyChanged, AddressOf ws_propertyChanged

            ' The name is made unique within the workbook before the sheet gets it, and the stored
            ' sheetName is updated to match.
            sheetName = fixSheetName(sheetName, statements.wb)

            ws.SheetName = sheetName

            ' Every Tag cast in this file relies on this link from sheet back to statement.
            ws.Tag = Me

        End Sub

        Friend Overloads Sub refreshWs()

            refreshImages(ws.ZoomFactor)

            ' One row per line item and one column per selected era; the column headers get fresh
            ' classWsEra wrappers at matching indexes.
            ws.RowCount = lineItems.Count

            If IsNothing(selectedEras) Then
                ws.ColumnCount = 0
            Else
                ws.ColumnCount = selectedEras.Count
            End If

            For column = 0 To ws.ColumnCount - 1

                Dim era = selectedEras(column)

                Dim wsEra As New classEras.classWsEra(Me, era, column)

                ws.ColumnHeader.Cells(0, column).Value = wsEra

            Next

            For Each lineItem In lineItems

                ' Each line item sits at its own rowIndex, which must lie within 0 to
                ' lineItems.Count - 1.
                ws.RowHeader.Cells(lineItem.rowIndex, 0).Value = lineItem

                Me.refreshCellType(lineItem)

            Next

            ' Formulas and range groups read line items from the row headers, so both run after
            ' the headers are filled.
            Me.refreshFormulas()
            Me.refreshRangeGroups()

        End Sub

        Private Sub refreshLineItems()

            lineItems = New List(Of classLineItem)

            Dim lineItem As classLineItem = Nothing

            For rowIndex As Integer = 0 To ws.RowCount - 1

                If Me.tryGetLineItem(lineItem, rowIndex) Then lineItems.Add(lineItem)

            Next

        End Sub

        Private Sub refreshCellType(lineItem As classLineItem)

            Dim row As Row = ws.Rows(lineItem.rowIndex)

            ' Any of the three lowest bits of wsValueType set gives the number cell type,
            ' otherwise text; for example 4 gives number and 8 gives text.
            If (lineItem.wsValueType And 7) <> 0 Then
                row.CellType = statements.ctNumber
            Else
                row.CellType = statements.ctText
            End If

            row.VerticalAlignment = CellVerticalAlignment.Top
            row.HorizontalAlignment = CellHorizontalAlignment.Left

        End Sub

        Private Sub refreshFormulas()

            Dim lineItem As classLineItem = Nothing
            ' The concept lookup is built once and reused for every calculated row.
            Dim conceptDictionary = Me.getLineItemDictionaryByConcept

            For rowIndex As Integer = 0 To wsDataModel.RowCount - 1

                If Me.tryGetLineItem(lineItem, rowIndex) Then

                    If lineItem.isCalculated Then
                        ' Calculated rows get a whole-row formula built from their calculation;
                        ' other rows get theirs cleared so an old formula does not stay behind.
                        ws.Rows(rowIndex).Formula = classFormulas.getFormula(Me, lineItem.calculation, conceptDictionary)
                    Else
                        ws.Rows(rowIndex).Formula = Nothing
                    End If

                End If

            Next

        End Sub

        Public Sub refresh()

            ' Does nothing until the sheet exists; otherwise asks each row's line item to refresh
            ' itself.
            If ws IsNot Nothing Then

                Dim lineItem As classLineItem = Nothing

                For rowIndex As Integer = 0 To ws.RowCount - 1

                    If Me.tryGetLineItem(lineItem, rowIndex) Then lineItem.refresh()

                Next

            End If

        End Sub

        ''' <summary>
        ''' Get the value of the cell using the wsRow and wsColumn. If refreshValue then the cellValue property
        ''' of wsCell is refreshed bij calling setWsCellValue.
        ''' </summary>
        ''' <param name="rowIndex"></param>
        ''' <param name="columnIndex"></param>
        ''' <param name="refreshValue"></param>
        ''' <returns></returns>
        Public Overrides Function getValue(rowIndex As Integer, columnIndex As Integer, refreshValue As Boolean) As classWsCell

            ' A new classWsFact is built for each call; it takes its value from the facts only
            ' when refreshValue is set.
            Dim wsCell As classWsCell = New classWsFact(Me, rowIndex, columnIndex, refreshValue, False, False)

            Return wsCell

        End Function

        Public Overrides Sub setWsCellValue(ByRef wsCell As classWsCell)

            Dim row As classLineItem = TryCast(wsCell.wsRow, classLineItem)

            Dim era As classEras.classWsEra = TryCast(wsCell.wsColumn, classEras.classWsEra)

            Dim fact As classFacts.classFact = Nothing

            ' Looks the fact up by the row's line item and the column's era; when none exists,
            ' wsCell keeps its current value and forced flag.
            If Me.statements.instance.facts.tryGetFact(fact, row, era) Then

                wsCell.isForced = fact.isForced

                wsCell.cellValue = fact.value

            End If

        End Sub

        Public Overrides Sub addOrUpdate(wsCell As classWsCell)

            Dim wsFact As classWsFact = TryCast(wsCell, classWsFact)

            If Not IsNothing(wsFact) Then

                ' The fact store is updated first, then the row and column are re-optimized for
                ' the new content and invalidated so the grid repaints them.
                statements.instance.facts.addOrUpdate(wsFact)

                wsCell.wsRow.optimize(False)

                ws.Rows(wsCell.wsRow.rowIndex).Invalidate()

                wsCell.wsColumn.optimize(False)

                ws.Columns(wsCell.wsColumn.columnIndex).Invalidate()

            End If

        End Sub

        Private Sub ws_propertyChanged(sender As Object, e As SheetViewPropertyChangeEventArgs)
            Select Case e.PropertyName
                Case "SheetName"
            End Select
        End Sub

#End Region

        Public Function getLineItemDictionaryByConcept() As Concurrent.ConcurrentDictionary(Of classConcepts.classConcept, List(Of classLineItem))

            Dim dictionary As New Concurrent.ConcurrentDictionary(Of classConcepts.classConcept, List(Of classLineItem))

            ' Groups the sheet's line items by concept in row order; every row is expected to have
            ' a line item in its header.
            For rowIndex = 0 To ws.RowCount - 1

                Dim lineItem As classLineItem

                lineItem = getLineItem(rowIndex)

                ' GetOrAdd creates the list the first time a concept is seen, so concepts used on
                ' several rows map to all of their line items.
                dictionary.GetOrAdd(lineItem.concept, Function() New List(Of classLineItem)).Add(lineItem)

            Next

            Return dictionary

        End Function

        Overrides Function ToString() As String
            ' Number followed by short title, for example 2 and "Balance" gives "2 Balance".
            Return _number.ToString & " " & _shortTitle
        End Function

        Public Sub notifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Function tryGetLineItems(ByRef lineItems As List(Of classLineItem), concept As classConcepts.classConcept) As Boolean

            ' Searches the lineItems list rather than the sheet, so it also works before the sheet
            ' exists; the out list is always new and the result is True only for at least one
            ' match.
            lineItems = New List(Of classLineItem)

            For Each lineItem In If(Me.lineItems, New List(Of classLineItem))

                If Equals(lineItem.concept, concept) Then
                    lineItems.Add(lineItem)
                End If

            Next

            Return lineItems.Count > 0

        End Function


#Region "tryGet..., get..."

        ''' <summary>
        ''' Tries to read the lineItem at rowindex of ws.
        ''' </summary>
        ''' <param name="lineItem"></param>
        ''' <param name="rowIndex"></param>
        ''' <returns></returns>
        Public Function tryGetLineItem(ByRef lineItem As classLineItem, rowIndex As Integer) As Boolean

            ' Returns False for row -1 and for row headers that do not hold a classLineItem.
            lineItem = getLineItem(rowIndex)

            Return Not IsNothing(lineItem)

        End Function

        Public Shared Function tryGetLineItem(ByRef lineItem As classLineItem, ws As SheetView, rowIndex As Integer) As Boolean

            ' False for a missing sheet or a sheet that does not belong to a statement.
            Dim stm As classStatement = If(IsNothing(ws), Nothing, TryCast(ws.Tag, classStatement))

            If IsNothing(stm) Then
                Return False
            Else
                Return stm.tryGetLineItem(lineItem, rowIndex)
            End If

        End Function

        Public Function getLineItem(rowIndex As Integer) As classLineItem

            If rowIndex = -1 Then Return Nothing

            Return TryCast(ws.RowHeader.Cells(rowIndex, 0).Value, classLineItem)

        End Function

        Public Function tryGetWsEra(ByRef wsEra As classEras.classWsEra, columnIndex As Integer) As Boolean

            wsEra = getWsEra(columnIndex)

            Return Not IsNothing(wsEra)

        End Function

        Public Function tryGetWsEra(ByRef wsEra As classEras.classWsEra, fact As classFacts.classFact) As Boolean

            ' On a match the wrapper of the first column containing the fact is returned. On
            ' False, ignore wsEra: it still holds whatever the last column header cast to.
            For i = 0 To ws.Columns.Count - 1

                wsEra = TryCast(ws.ColumnHeader.Cells(0, i).Value, classEras.classWsEra)

                If Not IsNothing(wsEra) AndAlso wsEra.contains(fact) Then Return True

            Next

            Return False

        End Function

        Public Function getWsEra(columnIndex As Integer) As classEras.classWsEra

            ' Nothing when the header holds something other than a classWsEra.
            Return TryCast(ws.ColumnHeader.Cells(0, columnIndex).Value, classEras.classWsEra)

        End Function

        Public Shared Function tryGetWsEra(ByRef wsEra As classEras.classWsEra, ws As SheetView, columnIndex As Integer) As Boolean

            ' False for sheets whose Tag is not a statement; unlike the line item version, ws
            ' itself must not be Nothing.
            Dim stm As classStatement = TryCast(ws.Tag, classStatement)

            If IsNothing(stm) Then
                Return False
            Else
                Return stm.tryGetWsEra(wsEra, columnIndex)
            End If

        End Function

#End Region

        Public Function getFact(lineItem As classLineItem, wsEra As classEras.classWsEra, Optional createIfMissing As Boolean = True, Optional throwException As Boolean = True) As classFacts.classFact

            ' createIfMissing and throwException are passed through to the fact store unchanged.
            Return statements.instance.facts.getFact(lineItem, wsEra, createIfMissing, throwException)

        End Function

        Public Function tryGetFact(ByRef fact As classFacts.classFact, lineItem As classLineItem, wsEra As classEras.classWsEra, Optional throwException As Boolean = True) As Boolean

            ' The lookup uses a temporary fact built only as a key, not one stored in the facts.
            Dim factKey = getFactKey(lineItem, wsEra)

            Return statements.instance.tryGetFact(fact, factKey, throwException)

        End Function

        Public Function tryGetFact(ByRef fact As classFacts.classFact, rowIndex As Integer, columnIndex As Integer, Optional throwException As Boolean = True) As Boolean

            Dim lineItem As classLineItem = Nothing
            Dim wsEra As classEras.classWsEra = Nothing

            ' The function name doubles as the result variable; it stays False unless both the
            ' line item and the era exist.
            tryGetFact = False

            If tryGetLineItem(lineItem, rowIndex) AndAlso
                tryGetWsEra(wsEra, columnIndex) Then

                tryGetFact = statements.instance.facts.tryGetFact(fact, lineItem, wsEra)

            End If

        End Function

        Public Function getFactKey(lineItem As classLineItem, wsEra As classEras.classWsEra) As classFacts.classFact

            Dim startDate As Nullable(Of Date)

            startDate = Nothing

            ' Only duration concepts carry the era's start date; instant concepts keep a Nothing
            ' start and use just the era's end date.
            If lineItem.concept.periodType = enumPeriodType.duration Then
                startDate = wsEra.era.startDate
            End If

            ' Maybe concept should be made in the copy of conceptPeriodUnit...
            Dim factKey As New classFacts.classFact(statements.instance.facts, lineItem.concept, startDate, wsEra.era.endDate, Nothing, wsEra.bcScenarios, wsEra.bcSegments, lineItem.unit, Nothing)

            Return factKey

        End Function

        Public Sub zooming(sender As Object, e As classWbZoomHelper.zoomingEventArgs)

            ' During a zoom only the images are rebuilt at the intermediate factor; rows and
            ' columns are measured again only when zooming completes.
            refreshImages(e.zoomFactor)

        End Sub

        Public Shadows Sub zoomingComplete(sender As Object, e As EventArgs)

            ' Images are rebuilt at the final zoom first, so the measurements below use images of
            ' the right size.
            refreshImages(ws.ZoomFactor)

            ' reset minimum row height and column width for geometrynodes in free lineitems and era columns

            Dim lineItem As classLineItem = Nothing
            Dim wsEra As classEras.classWsEra = Nothing

            For rowIndex As Integer = 0 To ws.RowCount - 1
                If tryGetLineItem(lineItem, rowIndex) Then lineItem.measure(False)
            Next

            For columnIndex As Integer = 0 To ws.ColumnCount - 1
                If tryGetWsEra(wsEra, columnIndex) Then wsEra.measure(True)
            Next

        End Sub

        Private Sub refreshImages(zoomfactor As Single)

            ' Images are rendered from the vector resources in the current theme colors at the
            ' zoomed size.
            Using vc As New classVectorGraphics

                Dim theme = getApplicationTheme()

                Dim normalForeColor = getThemeColor("C1FlexGrid\Styles\Normal\ForeColor", Nothing, theme)
                Dim fixedForeColor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, theme)
                Dim selectedForeColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", Nothing, theme)
                Dim borderColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Nothing, theme)

                ' Default sizes are scaled by the zoom factor and converted to whole numbers; for
                ' example a default width of 200 at zoom 1.5 gives 300.
                Dim smallSize As New Size(defaultSmallImageSizeInTwips.Width * zoomfactor,
                                          defaultSmallImageSizeInTwips.Height * zoomfactor)

                Dim tinySize As New Size(defaultTinyImageSizeInTwips.Width * zoomfactor,
                                         defaultTinyImageSizeInTwips.Height * zoomfactor)

                iWarning = vc.getResourceImage(My.Resources.svgWarningColored, tinySize, normalForeColor)

                ' The blank calculated image gets no color argument.
                iBlank = vc.getResourceImage(My.Resources.svgCalculatedBlank, smallSize)

                ' Cell
                iEquals = vc.getResourceImage(My.Resources.svgCalculatedEquals, smallSize, fixedForeColor)
                iEqualsEdit = vc.getResourceImage(My.Resources.svgFormulaEquals, smallSize, fixedForeColor)
                iPlus = vc.getResourceImage(My.Resources.svgCalculatedPlus, smallSize, fixedForeColor)
                iMinus = vc.getResourceImage(My.Resources.svgCalculatedMinus, smallSize, fixedForeColor)

                ' Corner selectall

                iCorner = vc.getResourceImage(My.Resources.svgWbCorner, smallSize, borderColor)

                ' Mouse over or selected

                iEqualsSelected = vc.getResourceImage(My.Resources.svgCalculatedEquals, smallSize, selectedForeColor)
                iEqualsEditSelected = vc.getResourceImage(My.Resources.svgFormulaEquals, smallSize, selectedForeColor)
                iPlusSelected = vc.getResourceImage(My.Resources.svgCalculatedPlus, smallSize, selectedForeColor)
                iMinusSelected = vc.getResourceImage(My.Resources.svgCalculatedMinus, smallSize, selectedForeColor)

                iCornerMouseOver = vc.getResourceImage(My.Resources.svgWbCorner, smallSize, selectedForeColor)

                ' Mode

                Select Case workbook.wsMode
                    Case enumWsMode.edit
                        iMode = vc.getResourceImage(My.Resources.svgEdit, smallSize, fixedForeColor)
                        iModeMouseOver = vc.getResourceImage(My.Resources.svgEdit, smallSize, selectedForeColor)
                    Case enumWsMode.settings
                        iMode = vc.getResourceImage(My.Resources.svgSettings, smallSize, fixedForeColor)
                        iModeMouseOver = vc.getResourceImage(My.Resources.svgSettings, smallSize, selectedForeColor)
                    Case enumWsMode.formula
                        iMode = vc.getResourceImage(My.Resources.svgCalculateEdit, smallSize, fixedForeColor)
                        iModeMouseOver = vc.getResourceImage(My.Resources.svgCalculateEdit, smallSize, selectedForeColor)
                End Select

            End Using

        End Sub

        Public Function CompareTo(other As classStatement) As Integer Implements IComparable(Of classStatement).CompareTo

            ' Orders statements by number through the shared alphanumeric comparer, the same order
            ' insert uses for tabs.
            Return globalAlphanumComparator.Compare(Me.number, other.number)

        End Function

#Region "Events"

        Public Shadows Event modeChanged As EventHandler(Of EventArgs)

#End Region

        Public Overloads Function getStats(Optional detailed As Boolean = False) As XElement

            Dim statementElement As New XElement("statement",
                                                  New XAttribute("shortTitle", Me.shortTitle),
                                                  New XAttribute("roleUri", Me.roleUri.ToString),
                                                  New XAttribute("lineItems", Me.lineItems.Count))


            ' Axis counts are added only when the axes object and its list both exist.
            If Not Me.scenarios Is Nothing AndAlso
                Not Me.scenarios.axes Is Nothing Then
                statementElement.Add(New XAttribute("scenarios", Me.scenarios.axes.Count))
            End If

            If Not Me.segments Is Nothing AndAlso
                Not Me.segments.axes Is Nothing Then
                statementElement.Add(New XAttribute("segments", Me.segments.axes.Count))
            End If

            ' Line item details come only on request and only when lineItems is set.
            If detailed Then

                Dim lineItemsElement As XElement = Nothing

                ' lineitems
                If Not Me.lineItems Is Nothing Then
                    lineItemsElement = New XElement("lineItems",
                                                    From lineItem In Me.lineItems
                                                    Select lineItem.getStats(detailed))
                    statementElement.Add(lineItemsElement)
                End If


            End If

            Return statementElement

        End Function

        Public Overrides Function getTooltip() As String

            ' Prefers the long title; without one the short title is shown with the "financials"
            ' category, and with one the long title gets "info".
            If String.IsNullOrEmpty(longTitle) Then

                Return tooltips.getToolTipText(shortTitle,
                                          Nothing,
                                          Nothing,
                                          Nothing,
                                          "financials",
                                         Nothing)

            Else

                Return tooltips.getToolTipText(longTitle,
                                          Nothing,
                                          Nothing,
                                          Nothing,
                                          "info",
                                         Nothing)

            End If

        End Function

        ''' <summary>
        ''' The dimension tree of one axis type for a statement, read from a presentation link or
        ''' from saved XML and written back as an element named after its type.
        ''' </summary>
        Public Class classAxes

            Public statement As classStatement

            Public Property type As enumType

            ''' <summary>
            ''' Top-level axis items sorted by order; mergePresentationLink replaces the list.
            ''' </summary>
            Public axes As List(Of classAxisItem)

            Public Property xElement As XElement
                Get
                    Dim xeAxes As XElement
                    ' The element name is the type name, scenario or segment, which is exactly
                    ' what tryGet matches on when loading.
                    xeAxes = New XElement(applicationNamespace + type.ToString,
                                          From axis In axes
                                          Select xeAxis = axis.xElement)
                    Return xeAxes
                End Get
                Set(value As XElement)
                    ' Child axis items are sorted by their order attribute when read, regardless
                    ' of document order.
                    axes = (From xeAxis In value.Elements(applicationNamespace + "axisItem")
                            Select New classAxisItem(Me, xeAxis)).OrderBy(Function(axis) axis.order).ToList
                End Set
            End Property

            Public Sub New(statement As classStatement, newType As enumType)

                Me.statement = statement
                type = newType

            End Sub

            Public Shared Function tryGet(statement As classStatement, xElement As XElement) As classAxes

                Dim axes As classAxes = Nothing

                If Not IsNothing(xElement) Then

                    ' Any other element name gives Nothing, as does a missing element.
                    If xElement.Name = applicationNamespace + "scenario" Then

                        axes = New classAxes(statement, enumType.scenario)
                        axes.xElement = xElement

                    ElseIf xElement.Name = applicationNamespace + "segment" Then

                        axes = New classAxes(statement, enumType.segment)
                        axes.xElement = xElement

                    End If

                End If

                Return axes

            End Function

            Enum enumType
                scenario
                segment
            End Enum

#Region "Presentation and definition links"

            Public Sub mergePresentationLink(preLink As classXbrlLinkbase.classXbrlLink, xbrl As classXbrl, Optional strict As Boolean = True, Optional throwException As Boolean = True)

                ' Replaces any earlier axes; each root arc whose from concept is a dimension item
                ' becomes one top-level axis item, and all other roots are ignored.
                axes = New List(Of classAxisItem)

                ' Substitution group name a concept must have to count as a dimension.
                Dim qNameDimensionItem = New Xml.XmlQualifiedName("dimensionItem", xbrlSpec.getXNamespace("xbrldt").NamespaceName)

                ' Start with root Arcs of the link, representing axes
                For Each rootArc In preLink.getRootArcs(True)
                    ' Check if subGroupAccount is valid in the schema of xbrl

                    Dim concept As classConcepts.classConcept = Nothing
                    Dim href As String = Nothing

                    ' A root is used only if its href resolves to an absolute URI against the
                    ' schema, the concept is found and its substitution group matches.
                    If preLink.locs.tryGetHref(href, rootArc.from) Then
                        Dim uri As Uri = Nothing
                        If tryGetUri(uri, href, xbrl.xbrlSchema.uri, UriKind.Absolute, throwException) AndAlso
                            statement.statements.instance.tryGetConcept(concept, href, xbrl, throwException) AndAlso
                            concept.substitutionGroup = qNameDimensionItem Then
                            ' Concept is dimension item: add axisItem

                            Dim xbrlName As classXbrlName = Nothing
                            If statement.statements.instance.tryGetXbrlName(xbrlName, rootArc.from, xbrl, xbrl.xbrlSchema.uri, strict, throwException) Then

                                ' The root item gets type domain, and so do its direct children in
                                ' the recursive call; every deeper level gets member.
                                Dim axisItem = New classAxisItem(Me,
                                                                 classAxisItem.enumType.domain,
                                                                 xbrlName,
                                                                 rootArc.order)

                                Me.mergePresentationLink(axisItem, xbrl, rootArc, classAxisItem.enumType.domain, strict, throwException)

                                axes.Add(axisItem)

                            End If

                        End If

                    End If

                Next

            End Sub

            ''' <summary>
            ''' Walks the arc tree below parentArc depth first and adds one axis item per child arc
            ''' whose to name resolves; children that fail to resolve are skipped together with
            ''' their subtrees.
            ''' </summary>
            Private Sub mergePresentationLink(parent As classAxisItem, xbrl As classXbrl, parentArc As classXbrlLinkbase.classXbrlLink.classXbrlArc, type As classAxisItem.enumType, strict As Boolean, throwException As Boolean)

                ' Go through the children of the arc
                If parentArc.children IsNot Nothing Then

                    ' The children list is replaced only when the arc has children, so leaf items
                    ' keep Nothing.
                    parent.children = New List(Of classAxisItem)

                    For Each childArc In parentArc.children

                        Dim xbrlName As classXbrlName = Nothing

                        If statement.statements.instance.tryGetXbrlName(
                                xbrlName,
                                childArc.to,
                                xbrl,
                                xbrl.xbrlSchema.uri,
                                strict,
                                throwException) Then

                            Dim axisItem = New classAxisItem(Me,
                                                             type,
                                                             xbrlName,
                                                             childArc.order)

                            ' The grandchildren are always built as members, whatever type this
                            ' level has.
                            Me.mergePresentationLink(axisItem, xbrl, childArc, classAxisItem.enumType.member, strict, throwException)

                            ' add keeps the children sorted by order after each insertion.
                            parent.add(axisItem)

                        End If

                    Next

                End If

            End Sub

            ''' <summary>
            ''' One node of an axis tree: its type, qualified XBRL name, order among siblings and
            ''' its child nodes.
            ''' </summary>
            Public Class classAxisItem
                Implements IComparable(Of classAxisItem)


                Sub add(child As classAxisItem)

                    If children Is Nothing Then children = New List(Of classAxisItem)

                    children.Add(child)

                    ' Sorting through CompareTo keeps siblings in ascending order; for orders 2
                    ' then 1 the list becomes 1, 2.
                    children.Sort()

                End Sub

                Public Property type As enumType

                Public Property xbrlName As classXbrlName

                Public Property order As Single

                Public Property children As List(Of classAxisItem)

                Private axes As classAxes

                Public Property xElement As XElement
                    Get
                        Dim xeAxisItem As XElement
                        xeAxisItem = New XElement(applicationNamespace + "axisItem")
                        xmlSetAttributeString(xeAxisItem, applicationNamespace + "type", type.ToString, "")
                        xmlSetAttributeString(xeAxisItem, applicationNamespace + "xbrlName", xbrlName.ToString, "")
                        ' Order is saved as a Single; the loader falls back to 0 when the
                        ' attribute is missing.
                        xmlSetAttributeSingle(xeAxisItem, applicationNamespace + "order", order, -1.0F)
                        ' Children are written recursively, giving a nested axisItem tree.
                        If Not IsNothing(children) AndAlso children.Count > 0 Then
                            For Each childItem In children
                                xeAxisItem.Add(childItem.xElement)
                            Next
                        End If
                        Return xeAxisItem
                    End Get
                    Set(value As XElement)

                        Dim xaType As XAttribute = value.Attribute(applicationNamespace + "type")

                        ' Type names are matched ignoring case; a missing or unknown type becomes
                        ' axis.
                        If Not [Enum].TryParse(xmlGetAttributeString(value.Attribute(applicationNamespace + "type"), ""), True, type) Then type = enumType.axis

                        xbrlName = New classXbrlName(xmlGetAttributeString(value.Attribute(applicationNamespace + "xbrlName"), ""))
                        order = xmlGetAttributeSingle(value.Attribute(applicationNamespace + "order"), 0.0F)

                        ' Elements returns an empty sequence rather than Nothing, so children
                        ' becomes a list, empty for leaf items, sorted by order.
                        Dim xeChildren As IEnumerable(Of XElement) = value.Elements(applicationNamespace + "axisItem")
                        If Not IsNothing(xeChildren) Then
                            children = xeChildren.Select(Of classAxisItem)(Function(xeChild) New classAxisItem(axes, xeChild)).OrderBy(Function(child) child.order).ToList
                        End If

                    End Set
                End Property

                Sub New(axes As classAxes, type As enumType, xbrlName As classXbrlName, order As Single)

                    Me.axes = axes
                    Me.type = type
                    Me.xbrlName = xbrlName
                    Me.order = order

                End Sub

                Sub New(axes As classAxes, xElement As XElement)

                    ' The parent axes must be set before the xElement setter runs, because the
                    ' setter passes it to every child it creates.
                    Me.axes = axes
                    Me.xElement = xElement

                End Sub

                Public Enum enumType
                    axis
                    domain
                    member
                End Enum

                Public Function CompareTo(other As classAxisItem) As Integer Implements IComparable(Of classAxisItem).CompareTo

                    ' Sibling order is by the numeric order value alone; equal orders compare as
                    ' 0.
                    Return order.CompareTo(other.order)

                End Function

            End Class
#End Region


        End Class

    End Class

End Class
