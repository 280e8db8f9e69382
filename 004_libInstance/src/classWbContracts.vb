Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms

Imports libCommon
Imports libCommon.moduleSysGeneral
Imports sysGeneral = libCommon.moduleSysGeneral
Imports wbGeneral = libCommon.moduleWbGeneral
Imports libEdgar

Imports C1.Win.Ribbon

Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports C1.Win.FlexReport
Imports System.Xml.Linq
Imports Humanizer

Public Class classWbContracts

#Region "classes"

#Region "sheetview row classes"

    ''' <summary>
    ''' Defines the column properties for the contract schedule worksheets.
    ''' </summary>
    Public Class classContractWsColumn
        Private ws As SheetView
        Private _cell As Cell

        Public Property order As Integer

        Public Property source As String

        Public Property id As String

        Public Property name As String

        Public Property header As String

        Public Property definition As String

        Public Property headerAlignment As enumAlignment

        Public Property valueAlignment As enumAlignment

        Public Property wsValueType As enumWsValueType

        Public Property columnType As String ' // values: "edit", "adjust", "calculate", "input", "output", "variable".

        Public Property footer As String

        Public Property cell As Cell
            Set(value As Cell)
                _cell = value
                With _cell
                    ' The header cell holds this column object itself. The visibility, lock,
                    ' format, optimize and tooltip code reads it back from ColumnHeader.Cells(0,
                    ' i).Value, and some of that code casts it directly, so every header cell on
                    ' these sheets must hold one.
                    .Value = Me
                    ' refreshCell reads headerAlignment and valueAlignment, so xElement has to be
                    ' applied before cell is assigned; the constructor does this.
                    refreshCell()
                End With
            End Set
            Get
                Return _cell
            End Get
        End Property

        Private Sub refreshCell()
            With _cell
                .HorizontalAlignment = wbGeneral.alignmentToHorizontalAlignment(headerAlignment, wbGeneral.wbSettings.defaultColumnHeaderAlignment)
                .VerticalAlignment = wbGeneral.alignmentToVerticalAlignment(headerAlignment, wbGeneral.wbSettings.defaultColumnHeaderAlignment)

                .Column.HorizontalAlignment = wbGeneral.alignmentToHorizontalAlignment(valueAlignment, wbGeneral.wbSettings.defaultValueAlignment)
                .Column.VerticalAlignment = wbGeneral.alignmentToVerticalAlignment(valueAlignment, wbGeneral.wbSettings.defaultValueAlignment)
            End With
        End Sub

        Public Property optimize As Boolean

        Public Function getToolTip() As String
            Return sysGeneral.tooltips.getToolTipText(header.Replace(vbNewLine, " "),
                                                                  definition,
                                                                  Nothing,
                                                                  ws.FpSpread.TitleInfo.Text & "(" & ws.TitleInfo.Text & ")",
                                                                  "info",
                                                                  "workbook")
        End Function

        ''' <summary>
        ''' Serializes the column properties defined here to/from an XElement
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property xElement As XElement
            Set(ByVal value As XElement)
                ' A missing attribute gives order 0, empty strings, no alignment, value type none
                ' and footer "blank".
                Me.order = xmlGetAttributeInteger(value.Attribute("order"), 0)
                Me.source = xmlGetAttributeString(value.Attribute("source"), "")
                Me.id = xmlGetAttributeString(value.Attribute("id"), "")
                Me.name = xmlGetAttributeString(value.Attribute("name"), "")
                ' In the header attribute a space stands for a line break and an underscore for a
                ' space, so "Contract_number billed" shows "Contract number" above "billed".
                ' getToolTip and the sort menu turn the line breaks back into spaces.
                Me.header = xmlGetAttributeString(value.Attribute("header"), "").Replace(" ", vbNewLine).Replace("_", " ")
                Me.definition = xmlGetAttributeString(value.Attribute("definition"), "")
                Me.headerAlignment = xmlGetAttributeAlignment(value.Attribute("headerAlignment"), enumAlignment.[default])
                Me.valueAlignment = xmlGetAttributeAlignment(value.Attribute("valueAlignment"), enumAlignment.[default])
                Me.wsValueType = CType(xmlGetAttributeEnum(value.Attribute("wsValueType"), enumWsValueType.blank), enumWsValueType)
                Me.columnType = xmlGetAttributeString(value.Attribute("columnType"), "")
                Me.footer = xmlGetAttributeString(value.Attribute("footer"), "blank")
            End Set
            Get
                Dim xeColumn As New XElement("column")
                xeColumn.SetAttributeValue("order", order)
                xeColumn.SetAttributeValue("source", xmlSetAttributeString(source, True))
                xeColumn.SetAttributeValue("id", xmlSetAttributeString(id, True))
                xeColumn.SetAttributeValue("name", xmlSetAttributeString(name, True))
                xeColumn.SetAttributeValue("header", xmlSetAttributeString(header, True))
                xeColumn.SetAttributeValue("definition", xmlSetAttributeString(definition, True))
                xeColumn.SetAttributeValue("headerAlignment", headerAlignment)
                xeColumn.SetAttributeValue("valueAlignment", valueAlignment)
                xeColumn.SetAttributeValue("wsValueType", wsValueType)
                xeColumn.SetAttributeValue("columnType", xmlSetAttributeString(columnType, True))
                xeColumn.SetAttributeValue("footer", xmlSetAttributeString(footer, True))
                Return xeColumn
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the class, given a worksheet and a serialized XElement
        ''' </summary>
        ''' <param name="ws"></param>
        ''' <param name="xElement"></param>
        ''' <remarks></remarks>
        Public Sub New(ws As SheetView, xElement As XElement)
            Me.ws = ws
            Me.xElement = xElement
        End Sub

        Public Overrides Function ToString() As String
            Return header
        End Function

    End Class

#End Region

#End Region

#Region "constructors"

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <param name="parentForm"></param>
    ''' <param name="contracts"></param>
    Public Sub New(parentForm As Form,
                   contracts As classContracts)

        ' initializes common variables required by the workbook
        AddHandler sysGeneral.wbZoomHelper.zoomingComplete, AddressOf zoomingComplete

        ' initializes workbook data - order dependent
        Me.parentForm = parentForm
        Me.contracts = contracts

        ' initializes the form controls
        initialize()

        ' initializes the workbook context menu objects
        cmWbContract = New classCmWbContract
        cmWbContractsSort = New classCmWbContractsSort(Nothing)

    End Sub

#End Region

#Region "activation"

    ''' <summary>
    ''' Activates the workbook
    ''' </summary>
    Public Sub activate()
        wbInput.Enabled = True
        wbCalculate.Enabled = True
    End Sub

    ''' <summary>
    ''' Deactivates the workbook
    ''' </summary>
    Public Sub deactivate()
        wbInput.Enabled = False
        wbCalculate.Enabled = False
    End Sub

#End Region

#Region "view options/filters"

    Private Sub setVisible(ws As SheetView, visible As Boolean, ParamArray id() As String)

        ' set edit/adjust columns
        For columnIndex = 0 To ws.ColumnCount - 1
            Dim wsColumn = TryCast(ws.ColumnHeader.Cells(0, columnIndex).Value, classWbContracts.classContractWsColumn)
            If IsNothing(wsColumn) Then Continue For
            ' Hidden columns are also made non-resizable, so they cannot be dragged back into
            ' view. Header cells that hold no column object are skipped.
            If id.Contains(wsColumn.id) Then
                ws.Columns(columnIndex).Visible = visible
                ws.Columns(columnIndex).Resizable = visible
            End If
        Next
    End Sub

    Private Sub contractEditModeChanged(sender As Object,
                                        e As enumMode)
        mode = e
    End Sub

#End Region

#Region "reports"

    ''' <summary>
    ''' Shows a financial data report for selected financing agencies for the selected era
    ''' </summary>
    Public Sub showReport()
        Using formContractSchedules As New formContractSchedules(contracts.instance)

            ' initializes form controls
            With formContractSchedules.fv
                .Ribbon.ViewMode = C1.Win.Ribbon.ViewMode.RibbonView
                .Ribbon.Minimized = False
            End With

            ' sets the era to be reported
            formContractSchedules.era = era

            ' sets the report sort properties
            formContractSchedules.contractInProgressComparitor.sortPropertyName = contractInProgressComparitor.sortPropertyName
            formContractSchedules.contractInProgressComparitor.sortAscending = contractInProgressComparitor.sortAscending

            formContractSchedules.completedContractComparitor.sortPropertyName = completedContractComparitor.sortPropertyName
            formContractSchedules.completedContractComparitor.sortAscending = completedContractComparitor.sortAscending

            ' shows the ws to which this form is bound
            If Equals(wbInput.ActiveSheet, wsInputInProgress) Then
                formContractSchedules.rtbContractsInProgress.Pressed = True
            Else
                formContractSchedules.rtbCompletedContracts.Pressed = True
            End If

            ' shows the report
            showChild(parentForm, formContractSchedules)

        End Using

    End Sub

#End Region

#Region "form level variables"

    Private parentForm As Form

    Public WithEvents scContracts As New C1.Win.C1SplitContainer.C1SplitContainer

    Friend WithEvents spInput As New C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents spCalculations As New C1.Win.C1SplitContainer.C1SplitterPanel

    Friend WithEvents ucCompletionCalculationMethod As New ucCompletionCalculationMethod
    Private themeController As New C1.Win.C1Themes.C1ThemeController

    Private _era As classEras.classEra

    Private _mode As enumMode = enumMode.edit

    Public Property cultureInfo As CultureInfo

    Public Property era As classEras.classEra
        Set(value As classEras.classEra)
            _era = value
            ' Setting era reloads both pairs of sheets. refreshData does nothing while era is
            ' Nothing.
            refreshData()
        End Set
        Get
            Return _era
        End Get
    End Property

    Public Property defaultHeaderAlignment As enumAlignment = enumAlignment.HAlignCenter Or enumAlignment.VAlignMiddle

    Public Property defaultValueAlignment As enumAlignment = enumAlignment.HAlignRight Or enumAlignment.VAlignMiddle

#End Region

#Region "contract data"

    Public WithEvents contracts As classContracts

    Friend showAdjustments As Boolean

    Private ctCurrency As CurrencyCellType
    Private ctCurrencyWithSymbol As CurrencyCellType
    Private ctCompletionCalculationMethod As TextCellType

#End Region

#Region "refresh data"

#Region "full refresh"

    ''' <summary>
    ''' Refreshes the worksheets with the current selected era data
    ''' </summary>
    Public Sub refreshData()
        ' era not yet set
        If IsNothing(era) Then Return

        refreshContractsInProgressData()
        refreshCompletedContractsData()

        ' A full refresh forces column widths, which replaces any widths the user set by hand.
        optimize(True)
    End Sub

#Region "contracts in progress"

    Private contractsInProgress As List(Of classContractInProgress)
    Public blContractsInProgress As BindingList(Of classContractInProgress)

    Private Sub refreshContractsInProgressData()

        ' clears the ws contracts in progress
        wsClear(wsInputInProgress)
        wsClear(wsCalculateInProgress)

        ' gets the ws contracts in progress
        contractsInProgress = contracts.getContractsInProgress(era, False, DateTime.MinValue, DateTime.MinValue)

        ' sorts the ws contracts in progress
        contractsInProgress.Sort(contractInProgressComparitor)

        ' sets the ws datasource
        blContractsInProgress = New BindingList(Of classContractInProgress)(contractsInProgress)

        ' Both sheets bind the same list, so model row n is the same contract on the input and
        ' calculate sheets. The row-height, scroll, row-move and row-lock code in this class
        ' relies on that.
        wsInputInProgress.DataSource = blContractsInProgress
        wsCalculateInProgress.DataSource = blContractsInProgress

        ' sets the ws row header values
        setRowHeaders(wsInputInProgress)

        ' sets the cell renderers for the first row
        wsSetCurrencyFormatWithSymbol(wsInputInProgress, 0)
        wsSetCurrencyFormatWithSymbol(wsCalculateInProgress, 0)

    End Sub

#End Region

#Region "completed contracts"

    Private completedContracts As List(Of classCompletedContract)
    Public blCompletedContracts As BindingList(Of classCompletedContract)

    Private Sub refreshCompletedContractsData()

        ' clears the ws completed contracts
        wsClear(wsInputCompleted)
        wsClear(wsCalculateCompleted)

        ' gets the ws completed contracts
        completedContracts = contracts.getCompletedContracts(era)

        ' sorts the ws completed contracts
        completedContracts.Sort(completedContractComparitor)

        ' sets the ws datasource
        blCompletedContracts = New BindingList(Of classCompletedContract)(completedContracts)

        wsInputCompleted.DataSource = blCompletedContracts
        wsCalculateCompleted.DataSource = blCompletedContracts

        ' refreshLocks covers all four sheets, including the in-progress pair, so it must run
        ' after those sheets are bound. refreshData runs the in-progress refresh first.
        refreshLocks()

        ' sets the ws row header values
        setRowHeaders(wsInputCompleted)

        ' sets the cell renderers for the first row
        wsSetCurrencyFormatWithSymbol(wsInputCompleted, 0)
        wsSetCurrencyFormatWithSymbol(wsCalculateCompleted, 0)

    End Sub

#End Region

    ''' <summary>
    ''' Unbinds the sheet, then sets the data model's row count to zero, so no rows from the
    ''' previous binding remain before a new list is bound.
    ''' </summary>
    Public Sub wsClear(ws As SheetView)

        ' removes the ws datasource
        ws.DataSource = Nothing

        ' removes all the rows
        DirectCast(ws.Models.Data, FarPoint.Win.Spread.Model.DefaultSheetDataModel).RowCount = 0
    End Sub

    ''' <summary>
    ''' Row headers are not bound; they are filled here from each row's contract number, mapping
    ''' view rows to model rows.
    ''' </summary>
    Private Sub setRowHeaders(ws As SheetView)
        If Equals(ws, wsInputInProgress) Then
            For rowIndex = 0 To ws.RowCount - 1
                Dim wsRowContractInProgress = getWsContractInProgress(rowIndex)
                ws.RowHeader.Cells(rowIndex, 0).Text = wsRowContractInProgress.ContractNumber
            Next
        ElseIf Equals(ws, wsInputCompleted) Then
            For rowIndex = 0 To ws.RowCount - 1
                Dim wsRowContractCompleted = getWsCompletedContract(rowIndex)
                ws.RowHeader.Cells(rowIndex, 0).Text = wsRowContractCompleted.ContractNumber
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gets the ws input contract in progress for the given row index
    ''' </summary>
    ''' <param name="wsRowIndex"></param>
    ''' <returns></returns>
    Private Function getWsContractInProgress(wsRowIndex As Integer) As classContractInProgress

        ' gets the row model index at which the desired contract is stored
        Dim modelRowIndex As Integer = wsInputInProgress.GetModelRowFromViewRow(wsRowIndex)

        ' gets the contract
        Return blContractsInProgress(modelRowIndex)

    End Function

    ''' <summary>
    ''' Gets the ws input completed contract for the given row index
    ''' </summary>
    ''' <param name="wsRowIndex"></param>
    ''' <returns></returns>
    Private Function getWsCompletedContract(wsRowIndex As Integer) As classCompletedContract

        ' gets the row model index at which the desired contract is stored
        Dim modelRowIndex As Integer = wsInputCompleted.GetModelRowFromViewRow(wsRowIndex)

        ' gets the contract
        Return blCompletedContracts(modelRowIndex)

    End Function

    ''' <summary>
    ''' Gets the contract represented by the active row and the active sheet
    ''' </summary>
    ''' <param name="contract"></param>
    ''' <returns></returns>
    Public Function tryGetActiveContract(ByRef contract As classContracts.classContract) As Boolean
        Dim ws = wbInput.ActiveSheet
        Dim activeRowIndex = ws.ActiveRowIndex
        ' ActiveRowIndex is -1 when no row is active, and then no contract is returned. Any sheet
        ' other than the in-progress one is treated as the completed sheet.
        If activeRowIndex > -1 Then
            If Equals(ws, wsInputInProgress) Then
                Dim wsContractInProgress = getWsContractInProgress(activeRowIndex)
                contract = wsContractInProgress.contract
                Return True
            Else
                Dim wsCompletedContract = getWsCompletedContract(activeRowIndex)
                contract = wsCompletedContract.contract
                Return True
            End If
        Else
            Return False
        End If
    End Function

#End Region

#Region "contract changes"

    ''' <summary>
    ''' Handles the addition, update and removal of contracts in the contracts collection
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub contracts_contractChanged(sender As Object, e As classRecordChangedEventArgs) Handles contracts.contractChanged
        Dim contract = DirectCast(e.record, classContracts.classContract)
        Select Case e.changeType
            Case classRecordChangedEventArgs.enumChangeType.add
                addContract(contract)

            Case classRecordChangedEventArgs.enumChangeType.update
                updateContract(contract)

            Case classRecordChangedEventArgs.enumChangeType.remove
                removeContract(contract)

        End Select
        ' the currency symbol stays on the top row when a contract is added or removed there
        If wsInputInProgress.RowCount > 1 Then refreshTopRowCurrencyFormats(wsInputInProgress, wsCalculateInProgress, 1)
        If wsInputCompleted.RowCount > 1 Then refreshTopRowCurrencyFormats(wsInputCompleted, wsCalculateCompleted, 1)
    End Sub

    ''' <summary>
    ''' Adds a new contract to the worksheet corresponding to its status
    ''' </summary>
    ''' <param name="contract"></param>
    Private Sub addContract(contract As classContracts.classContract)
        Dim status = classContracts.classContract.getStatus(contract, era)
        Dim isAdded As Boolean = False

        If classContracts.classContract.isInProgress(status) Then
            Dim wsContractInProgress = contracts.getContractInProgress(contract, era, classContracts.classContract.enumStatus.none)
            ' calc runs before the row is shown so the calculated columns have values.
            wsContractInProgress.calc()

            ' inserts the contract at its sorted position
            Dim rowIndex As Integer
            For rowIndex = 0 To wsInputInProgress.RowCount - 1
                ' Compare(...) < 1 means the new contract sorts before this row or level with it,
                ' so it goes ahead of any equal rows. With contract numbers 10, 20 and 30 in
                ' ascending order, a new 20 is inserted at index 1. When no row qualifies, the
                ' loop ends with rowIndex equal to the old row count, which is where the appended
                ' contract lands; on an empty sheet that is 0.
                If contractInProgressComparitor.Compare(wsContractInProgress, blContractsInProgress(rowIndex)) < 1 Then
                    ' The insert goes through blContractsInProgress, whose ListChanged adds the row
                    ' to both bound sheets at the same position.
                    blContractsInProgress.Insert(rowIndex, wsContractInProgress)
                    isAdded = True
                    Exit For
                End If
            Next
            If Not isAdded Then
                blContractsInProgress.Add(wsContractInProgress)
            End If

            refreshWsInProgressRow(rowIndex)
            optimizeRow(wsInputInProgress, wsCalculateInProgress, rowIndex)
            wsInputInProgress.SetActiveCell(rowIndex, 0)

        ElseIf classContracts.classContract.isCompleted(status) Then
            Dim completedContract = contracts.getCompletedContract(contract, era)
            completedContract.calc()
            ' inserts the contract through the binding list at its sorted position, as above
            Dim rowIndex = completedContracts.FindIndex(Function(x) completedContractComparitor.Compare(completedContract, x) < 1)
            If rowIndex = -1 Then rowIndex = completedContracts.Count
            blCompletedContracts.Insert(rowIndex, completedContract)

            refreshWsCompletedRow(rowIndex)
            optimizeRow(wsInputCompleted, wsCalculateCompleted, rowIndex)
            wsInputCompleted.SetActiveCell(rowIndex, 0)
        End If
    End Sub

    ''' <summary>
    ''' Updates a contract, moving it between the worksheets if its status has changed
    ''' </summary>
    ''' <param name="contract"></param>
    Private Sub updateContract(contract As classContracts.classContract)
        Dim status = classContracts.classContract.getStatus(contract, era)
        Dim viewRowIndex As Integer
        Dim modelRowIndex As Integer

        ' The status for the era picks the target sheet. The contract is refreshed or added there
        ' first and then removed from the other sheet, so a status change moves it. A status that
        ' is neither in progress nor completed removes it from both sheets.
        If classContracts.classContract.isInProgress(status) Then
            ' modelRowIndex is reused for both searches; each search sets it to -1 when the
            ' contract is not found.
            If tryFindContractInProgressModelRowIndex(modelRowIndex, contract) Then
                viewRowIndex = wsInputInProgress.GetViewRowFromModelRow(modelRowIndex)
                refreshWsInProgressRow(viewRowIndex)
            Else
                addContract(contract)
            End If
            If tryFindCompletedContractModelRowIndex(modelRowIndex, contract) Then
                blCompletedContracts.RemoveAt(modelRowIndex)
            End If

        ElseIf classContracts.classContract.isCompleted(status) Then
            If tryFindContractInProgressModelRowIndex(modelRowIndex, contract) Then
                blContractsInProgress.RemoveAt(modelRowIndex)
            End If
            If tryFindCompletedContractModelRowIndex(modelRowIndex, contract) Then
                viewRowIndex = wsInputCompleted.GetViewRowFromModelRow(modelRowIndex)
                refreshWsCompletedRow(viewRowIndex)
            Else
                addContract(contract)
            End If

        Else
            removeContract(contract)
        End If
    End Sub

    ''' <summary>
    ''' Removes a contract from the worksheets
    ''' </summary>
    ''' <param name="contract"></param>
    Private Sub removeContract(contract As classContracts.classContract)
        Dim modelRowIndex As Integer
        If tryFindContractInProgressModelRowIndex(modelRowIndex, contract) Then
            blContractsInProgress.RemoveAt(modelRowIndex)
        End If
        If tryFindCompletedContractModelRowIndex(modelRowIndex, contract) Then
            blCompletedContracts.RemoveAt(modelRowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Matches the row by Equals on its contract. On success modelRowIndex holds the match;
    ''' otherwise it is -1.
    ''' </summary>
    Private Function tryFindContractInProgressModelRowIndex(ByRef modelRowIndex As Integer,
                                                            contract As classContracts.classContract) As Boolean
        For modelRowIndex = 0 To blContractsInProgress.Count - 1
            If Equals(blContractsInProgress(modelRowIndex).contract, contract) Then
                Return True
            End If
        Next
        modelRowIndex = -1
        Return False
    End Function

    Private Function tryFindCompletedContractModelRowIndex(ByRef modelRowIndex As Integer,
                                                           contract As classContracts.classContract) As Boolean
        For modelRowIndex = 0 To blCompletedContracts.Count - 1
            If Equals(blCompletedContracts(modelRowIndex).contract, contract) Then
                Return True
            End If
        Next
        modelRowIndex = -1
        Return False
    End Function

    ''' <summary>
    ''' rowIndex is a view row. The header and the row at that index are redrawn on both sheets.
    ''' </summary>
    Private Sub refreshWsInProgressRow(rowIndex As Integer)
        Dim wsContractInProgress = getWsContractInProgress(rowIndex)
        wsInputInProgress.RowHeader.Cells(rowIndex, 0).Value = wsContractInProgress.ContractNumber
        wsInputInProgress.Rows(rowIndex).Invalidate()
        wsCalculateInProgress.Rows(rowIndex).Invalidate()
    End Sub

    Private Sub refreshWsCompletedRow(rowIndex As Integer)
        Dim wsCompletedContract = getWsCompletedContract(rowIndex)
        wsInputCompleted.RowHeader.Cells(rowIndex, 0).Value = wsCompletedContract.ContractNumber
        wsInputCompleted.Rows(rowIndex).Invalidate()
        wsCalculateCompleted.Rows(rowIndex).Invalidate()
    End Sub

#End Region

#Region "contextmenu"

    ''' <summary>
    ''' Handles the wb mouse down event for the input and calculation workbooks
    ''' 
    ''' If the user clicks on a column ws contract sort menu item, sort the ws 
    ''' If the user clicks on the row header column, set the row header context menu items for the workbook to be displayed
    ''' If the user clicks a row cell, set the row context menu items for the workbook to be displayed
    ''' 
    ''' </summary>
    ''' <param name="sender">WB calling the method</param>
    ''' <param name="e">Contains the mouse clicking information</param>
    ''' <remarks></remarks>
    Private sortWb As FpSpread

    Private Sub wb_MouseDown(sender As Object,
                             e As MouseEventArgs) Handles wbInput.MouseDown, wbCalculate.MouseDown
        ' The clicked workbook is kept for the sort handler, which sorts the other sheet as well
        ' only when the click was on wbInput.
        sortWb = sender
        Dim isSortWbInput As Boolean = Equals(sortWb, wbInput)

        ' removes any default context menu the workbook may have
        cmWbContractsSort.ch.SetC1ContextMenu(sortWb, Nothing)
        cmWbContract.ch.SetC1ContextMenu(sortWb, Nothing)

        ' only interested if the mouse click occurs on the active sheet
        If IsNothing(sortWb.ActiveSheet) Then Return

        ' gets the hit test information for the mouse click
        Dim cellInfo As classCellInfo = wbGeneral.getCellInfoFromPoint(sortWb, e.X, e.Y)

        ' gets the ws on which the mouse click has occurred
        Dim ws = sortWb.ActiveSheet

        ' user click on the column header
        If cellInfo.HitTestType = HitTestType.ColumnHeader Then

            Dim wsColumn As classContractWsColumn = ws.ColumnHeader.Cells(0, cellInfo.columnIndex).Value
            sortPropertyName = wsColumn.name
            ' Line breaks in the header come from the XML header attribute and are turned back
            ' into spaces for the menu caption. "&" is doubled so it shows as a literal character
            ' instead of marking a keyboard shortcut.
            Dim header = wsColumn.header.Replace(vbNewLine, " ").Replace("&", "&&")

            ' A column name may carry a prefix that ends in a colon; only the text after the first
            ' colon is the property name. "prefix:ContractNumber" gives "ContractNumber". With no
            ' colon, IndexOf returns -1, so the whole name is kept. refreshWorksheet uses the same
            ' rule for DataField.
            sortPropertyName = sortPropertyName.Substring(sortPropertyName.IndexOf(":") + 1)
            cmWbContractsSort.setCurrentColumnInfo(cellInfo.columnIndex,
                                                   header,
                                                   wsColumn.source,
                                                   sortPropertyName,
                                                   isSortWbInput,
                                                   "Sort by:" & header)

            ' sets the default context menu for the workbook
            cmWbContractsSort.ch.SetC1ContextMenu(sortWb, cmWbContractsSort.cm)

            ' sets the link menu item option visibility level
            cmWbContractsSort.setVisible(False, False)

            ' user clicks between the column header and the first column and the row header
        ElseIf cellInfo.HitTestType = HitTestType.UpperLeft Then

            'NOTE-only allows sorting by any ws sort property that is a property on the contract - would allow sorting by other than properties on the contract if otherSourcePropertyMaps added

            ' sets the column to be sorted
            cmWbContractsSort.setCurrentColumnInfo(-1,
                                                   "Contract number",
                                                   "fiscalYearData",
                                                   "ContractNumber",
                                                   isSortWbInput,
                                                   "Sort by:Contract number")

            ' sets the default context menu for the workbook
            cmWbContractsSort.ch.SetC1ContextMenu(sortWb, cmWbContractsSort.cm)

            ' sets the link menu item option visibility level
            cmWbContractsSort.setVisible(True, wbInput.ActiveSheetIndex = 1)

            ' user clicks on the row header cell
        ElseIf cellInfo.HitTestType = HitTestType.RowHeader AndAlso cellInfo.rowIndex > -1 Then

            ' gets the row header caption
            Dim rowHeaderText = "Edit contract:" & ws.RowHeader.Cells(cellInfo.rowIndex, 0).Text

            ' gets the index of the contract
            Dim modelRowIndex = ws.GetModelRowFromViewRow(cellInfo.rowIndex)

            Dim contract As classContracts.classContract = Nothing
            Dim contractNumber As String
            Dim command As C1.Win.C1Command.C1Command = Nothing

            Dim isSheetInProgress As Boolean = Equals(ws, wsInputInProgress)

            ' sets the context menu options for the workbook
            If classWbContextMenu.tryGetCommandByName(command, cmWbContract, "cmndReopenContract") Then
                command.Visible = Not isSheetInProgress
            End If
            If classWbContextMenu.tryGetCommandByName(command, cmWbContract, "cmndCloseContract") Then
                command.Visible = isSheetInProgress
            End If

            ' gets the contract corresponding to the selected row and sheet
            If isSheetInProgress Then
                Dim wsContractInProgress = blContractsInProgress(modelRowIndex)
                contractNumber = wsContractInProgress.ContractNumber
                contract = wsContractInProgress.contract
            Else
                Dim wsCompletedContract = blCompletedContracts(modelRowIndex)
                contractNumber = wsCompletedContract.ContractNumber
                contract = wsCompletedContract.contract
            End If

            ' sets the row and contract for the context menu
            cmWbContract.rowIndex = cellInfo.rowIndex
            cmWbContract.contract = contract

            ' sets the context menu
            cmWbContract.setSideCaption(contractNumber)
            cmWbContract.ch.SetC1ContextMenu(sortWb, cmWbContract.cm)

        Else ' user clicks cell other than column header and row header cell
            ' removes any default context menu the workbook may have
            cmWbContractsSort.ch.SetC1ContextMenu(sortWb, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Handles the selection of all the contract context menu items
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmWbContract_itemSelected(sender As Object, e As C1.Win.C1Command.C1Command) Handles cmWbContract.itemSelected
        Select Case e.Name
            Case "cmndEditContract"
                editContract(cmWbContract.contract)

            Case "cmndAddContract"
                addContract()

            Case "cmndDeleteContract"
                deleteContract(cmWbContract.contract)

            Case "cmndReopenContract", "cmndCloseContract"
                closeContract(cmWbContract.contract)

        End Select

    End Sub

    ''' <summary>
    ''' Edits the given contract
    ''' </summary>
    ''' <param name="contract"></param>
    ''' <remarks></remarks>
    Public Sub editContract(contract As classContracts.classContract)
        ' sets up the controls on the contract form
        Dim f As New formContract(contracts, contract)

        ' shows the form for editing the contract; its OK applies the edit (tryUpdate)
        showChild(parentForm, f)
    End Sub

    ''' <summary>
    ''' Adds a new contract
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub addContract()

        ' sets up the controls on the schedule/contract form
        Dim f As New formContract(contracts, Nothing)

        ' shows the form for creating a new contract
        showChild(parentForm, f)

    End Sub

    ''' <summary>
    ''' Deletes a given contract 
    ''' </summary>
    ''' <param name="contract"></param>
    ''' <remarks></remarks>
    Public Sub deleteContract(contract As classContracts.classContract)
        ' Cancel is the default button, so pressing Enter does not remove the contract.
        If _messageBox.Show("All contract information for all years will be removed." & vbNewLine &
                            "Press OK to remove the contract.",
                            "Remove Contract:" & contract.ContractNumber,
                            MessageBoxButtons.OKCancel,
                            MessageBoxIcon.Question,
                            MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.OK Then

            ' if the contract is successfully removed from the database, remove it from the run time collection
            contracts.tryRemove(contract.id)

        End If
    End Sub

    Public Sub closeContract(contract As classContracts.classContract)

        ' sets up the controls on the schedule/contract form
        Dim f As New formContract(contracts, contract)

        ' shows the form for editing the contract
        f.idpEndDate.Focus()
        ' ShowDialog is modal; the form's OK applies the edit (tryUpdate).
        f.ShowDialog()
    End Sub

    Friend contractInProgressComparitor As New classContracts.classContractInProgressComparitor
    Friend completedContractComparitor As New classContracts.classCompletedContractComparitor

    Friend sortAscending As Boolean = True
    Friend sortSource As String = "fiscalYearData"
    Friend sortPropertyName As String = "contractAmount"
    Friend useContractNumber As Boolean = True

    Private Sub cmWbContractsSort_itemSelected(sender As Object, cmndContractSort As C1.Win.C1Command.C1Command) Handles cmWbContractsSort.itemSelected

        Dim name = cmndContractSort.Name

        Select Case name
            Case "cmndContractSortThisColumnAscending"
                sortSource = cmWbContractsSort.contractPropertySource
                sortPropertyName = cmWbContractsSort.contractPropertyName
                sortAscending = True

            Case "cmndContractSortThisColumnDescending"
                sortSource = cmWbContractsSort.contractPropertySource
                sortPropertyName = cmWbContractsSort.contractPropertyName
                sortAscending = False

            Case "cmndContractSortStartDateAscending"
                ' Date sorts set sortWb to wbInput so that, when linking is on, they also apply to
                ' the other sheet. Column sorts keep the workbook that was clicked.
                sortWb = wbInput
                sortSource = "fiscalYearData"
                sortPropertyName = "ContractStartDate"
                sortAscending = True

            Case "cmndContractSortStartDateDescending"
                sortWb = wbInput
                sortSource = "fiscalYearData"
                sortPropertyName = "ContractStartDate"
                sortAscending = False

            Case "cmndContractSortEndDateAscending"
                sortWb = wbInput
                sortSource = "fiscalYearData"
                sortPropertyName = "ContractEndDate"
                sortAscending = True

            Case "cmndContractSortEndDateDescending"
                sortWb = wbInput
                sortSource = "fiscalYearData"
                sortPropertyName = "ContractEndDate"
                sortAscending = False

            Case "cmndContractSortLink"
                ' The link item sorts nothing here.
                Return
        End Select

        ' The active input sheet is sorted. The other sheet is sorted too only when sortWb is
        ' wbInput and the sort menu is linked.
        If Equals(wbInput.ActiveSheet, wsInputInProgress) Then
            ' user requested sort in progress contracts worksheet
            sortInProgressContractsWorksheets(sortPropertyName, sortAscending)
            If Equals(sortWb, wbInput) AndAlso cmWbContractsSort.linked Then
                sortCompletedContractsWorksheets(sortPropertyName, sortAscending)
            End If
        Else
            ' user requested sort completed contracts worksheet
            sortCompletedContractsWorksheets(sortPropertyName, sortAscending)
            If Equals(sortWb, wbInput) AndAlso cmWbContractsSort.linked Then
                sortInProgressContractsWorksheets(sortPropertyName, sortAscending)
            End If
        End If

    End Sub

    Public Sub sortInProgressContractsWorksheets(sortPropertyName As String,
                                                 sortAscending As Boolean)
        ' remembers the selected contract and the top one
        Dim wsRowContractInProgress = If(wsInputInProgress.ActiveRowIndex > -1 AndAlso contractsInProgress.Count > 0, getWsContractInProgress(wsInputInProgress.ActiveRowIndex), Nothing)
        Dim wsTopContractInProgress = If(contractsInProgress.Count > 0, getWsContractInProgress(0), Nothing)

        ' set the new comparitors
        contractInProgressComparitor.sortPropertyName = sortPropertyName
        contractInProgressComparitor.sortAscending = sortAscending

        wbInput.SuspendLayout()
        wbCalculate.SuspendLayout()

        ' sorts the ws contracts in progress based on the selected property and direction
        contractsInProgress.Sort(contractInProgressComparitor)
        ' the list was sorted under the binding list, so both bound sheets are told to reload
        blContractsInProgress.ResetBindings()
        refreshTopRowCurrencyFormats(wsInputInProgress, wsCalculateInProgress, contractsInProgress.IndexOf(wsTopContractInProgress))
        setRowHeaders(wsInputInProgress)

        ' reselects the row of the previously selected contract
        wsInputInProgress.ActiveRowIndex = contractsInProgress.FindIndex(Function(x) Equals(x, wsRowContractInProgress))

        ' show the ws
        wbInput.ResumeLayout()
        wbCalculate.ResumeLayout()

    End Sub

    Public Sub sortCompletedContractsWorksheets(sortPropertyName As String,
                                                sortAscending As Boolean)

        ' remembers the selected contract and the top one
        Dim wsRowContractCompleted = If(wsInputCompleted.ActiveRowIndex > -1 AndAlso completedContracts.Count > 0, getWsCompletedContract(wsInputCompleted.ActiveRowIndex), Nothing)
        Dim wsTopCompletedContract = If(completedContracts.Count > 0, getWsCompletedContract(0), Nothing)

        ' set the new comparitors
        completedContractComparitor.sortPropertyName = sortPropertyName
        completedContractComparitor.sortAscending = sortAscending

        wbInput.SuspendLayout()
        wbCalculate.SuspendLayout()

        ' sorts the ws completed contracts based on the selected property and direction
        completedContracts.Sort(completedContractComparitor)
        blCompletedContracts.ResetBindings()
        refreshTopRowCurrencyFormats(wsInputCompleted, wsCalculateCompleted, completedContracts.IndexOf(wsTopCompletedContract))
        setRowHeaders(wsInputCompleted)

        ' reselects the row of the previously selected contract
        wsInputCompleted.ActiveRowIndex = completedContracts.FindIndex(Function(x) Equals(x, wsRowContractCompleted))

        ' show the ws
        wbInput.ResumeLayout()
        wbCalculate.ResumeLayout()

    End Sub

#End Region

#Region "ws refresh"

#Region "cell format"

    ''' <summary>
    ''' Initializes the cells in the first row to have a currency format with symbol
    ''' The new top row additional detail shown will have a calculated total in its currency cells
    ''' </summary>
    ''' <param name="wsInput"></param>
    ''' <param name="wsCalculate"></param>
    ''' <param name="oldTopRowNewRowIndex">0 if the top row is not changing, -1 if new top row not set on worksheet, new row index if top row is changing</param>
    Private Sub refreshTopRowCurrencyFormats(wsInput As SheetView,
                                             wsCalculate As SheetView,
                                             Optional oldTopRowNewRowIndex As Integer = -1)
        ' removes the first row formatting from the input and calculate ws - if the first row stays as the first row there is nothing to change
        If oldTopRowNewRowIndex = 0 Then Exit Sub
        ' A positive index is where the old top row now sits. Its symbol formatting is cleared on
        ' both sheets before row 0 gets it.
        If oldTopRowNewRowIndex <> -1 Then
            wsInput.Cells(oldTopRowNewRowIndex, 0, oldTopRowNewRowIndex, wsInput.ColumnCount - 1).CellType = Nothing
            wsCalculate.Cells(oldTopRowNewRowIndex, 0, oldTopRowNewRowIndex, wsCalculate.ColumnCount - 1).CellType = Nothing
        End If
        wsSetCurrencyFormatWithSymbol(wsInput, 0)
        wsSetCurrencyFormatWithSymbol(wsCalculate, 0)
    End Sub

    ''' <summary>
    ''' DirectCast requires every header cell to hold a classContractWsColumn. A sheet with no rows
    ''' is skipped so that row 0 is not addressed.
    ''' </summary>
    Private Sub wsSetCurrencyFormatWithSymbol(ws As SheetView,
                                              rowIndex As Integer)
        If ws.RowCount > 0 Then
            For columnIndex = 0 To ws.ColumnCount - 1
                If DirectCast(ws.ColumnHeader.Cells(0, columnIndex).Value, classContractWsColumn).wsValueType = enumWsValueType.currency Then
                    ws.Cells(rowIndex, columnIndex).CellType = ctCurrencyWithSymbol
                End If
            Next
        End If
    End Sub

#End Region

#Region "lock"

    Private Sub refreshLocks()
        refreshWsLocks(wsInputInProgress)
        refreshWsLocks(wsCalculateInProgress)
        refreshWsLocks(wsInputCompleted)
        refreshWsLocks(wsCalculateCompleted)
    End Sub

    Private Sub refreshWsLocks(ws As SheetView)

        ' Cell locks take effect only while the sheet is protected, so protection is turned on
        ' before the column locks are set.
        ws.Protect = True
        For columnIndex = 0 To ws.Columns.Count - 1
            Dim wsColumn As classContractWsColumn = ws.ColumnHeader.Cells(0, columnIndex).Value
            If IsNothing(wsColumn) Then Continue For

            ' Declared in the loop, a VB local keeps its value from the last pass unless it is
            ' initialised, so a type no case handles is unlocked.
            Dim isLocked As Boolean = False
            Select Case wsColumn.columnType
                Case "edit"
                    ' enumMode.edit is 0 and adjust is 1, so CBool(mode) unlocks edit columns only
                    ' in edit mode. The next case unlocks adjust columns only in adjust mode.
                    isLocked = CBool(mode)

                Case "adjust"
                    isLocked = Not Equals(mode, enumMode.adjust)

                Case "calculate"
                    isLocked = True

                Case "variable"
                    isLocked = True

                Case "subeditor"
                    isLocked = False
            End Select

            ws.Columns(columnIndex).Locked = isLocked

        Next

        refreshRowLocks(ws)

    End Sub

    Public Property mode As enumMode
        Set(value As enumMode)
            ' Nothing happens when the mode is unchanged. A change shows the adjustment columns
            ' only in adjust mode and then relocks all four sheets.
            If _mode <> value Then
                _mode = value
                showAdjustments = _mode = enumMode.adjust
                setVisible(wsInputInProgress, showAdjustments,
                           "app_ContractCostsIncurredToDateAdjustment",
                           "app_InventoryForLongTermContractsOrProgramsAdjustment",
                           "app_ContractBillingsAdjustment",
                           "app_estimateAdjustment")
                setVisible(wsInputCompleted, showAdjustments,
                           "app_ContractCostsIncurredToDateAdjustment",
                           "app_InventoryForLongTermContractsOrProgramsAdjustment",
                           "app_ContractBillingsAdjustment",
                           "app_estimateAdjustment")
                refreshLocks()
            End If
        End Set
        Get
            Return _mode
        End Get
    End Property

    Public Enum enumMode
        edit
        adjust
    End Enum

    ''' <summary>
    ''' Only the in-progress input sheet has row locks. They are written to two columns of the
    ''' calculate sheet, using row indexes from the input sheet, which shows the same contracts in
    ''' the same rows.
    ''' </summary>
    Public Sub refreshRowLocks(ws As SheetView)
        If Equals(ws, wsInputInProgress) Then
            For rowIndex = 0 To ws.RowCount - 1
                Dim wsContractInProgress = getWsContractInProgress(rowIndex)
                setRowLockContractInProgress(wsContractInProgress, rowIndex)
            Next
        End If
    End Sub

    Public Sub refreshRowLock(ws As SheetView,
                              rowIndex As Integer)
        If Equals(ws, wsInputInProgress) Then
            Dim wsContractInProgress = getWsContractInProgress(rowIndex)
            setRowLockContractInProgress(wsContractInProgress, rowIndex)
        ElseIf Equals(ws, wsCalculateCompleted) Then
            Dim wsCompletedContract = getWsCompletedContract(rowIndex)
        End If
    End Sub

    Private Sub setRowLockContractInProgress(wsContractInProgress As classContractInProgress,
                                             rowIndex As Integer)
        ' input calculate - lock cost and billings in excess if required 
        Dim columnIndex As Integer
        If tryGetColumnIndexByDataField(columnIndex, wsCalculateInProgress, "CostsAndEarningsInExcessOfBillings") Then
            ' On the calculate sheet the excess columns can be edited only for miscellaneous
            ' contracts; for every other contract these cells are locked.
            wsCalculateInProgress.Cells(rowIndex, columnIndex).Locked = Not wsContractInProgress.contract.MiscellaneousContractsFlag
        End If

        If tryGetColumnIndexByDataField(columnIndex, wsCalculateInProgress, "BillingsInExcessOfCostAndEarnings") Then
            wsCalculateInProgress.Cells(rowIndex, columnIndex).Locked = Not wsContractInProgress.contract.MiscellaneousContractsFlag
        End If
    End Sub

#End Region

#Region "active sheet change"

    Private Sub wb_TopChange(sender As Object, e As TopChangeEventArgs) Handles wbInput.TopChange, wbCalculate.TopChange
        ' synchs the top row of the input and calculate workbooks
        If e.NewTop > -1 Then
            If sender.Equals(wbInput) Then
                wbCalculate.SetViewportTopRow(0, e.NewTop)
            Else
                wbInput.SetViewportTopRow(0, e.NewTop)
            End If
        End If
    End Sub

    Private Sub wb_RowHeightChanging(sender As Object, e As RowHeightChangingEventArgs) Handles wbInput.RowHeightChanging, wbCalculate.RowHeightChanging
        ' synchs the row heights of the input and calculate workbooks
        If sender.Equals(wbInput) Then
            syncRowHeights(wbCalculate, e)
        Else
            syncRowHeights(wbInput, e)
        End If
    End Sub

    Private Sub wbInput_ActiveSheetChanged(sender As Object, e As EventArgs) Handles wbInput.ActiveSheetChanged
        ' shows the calculate ws corresponding to the input ws
        If Equals(wbInput.ActiveSheet, wsInputInProgress) Then
            ' The calculate workbook follows the sheet chosen in the input workbook; any sheet
            ' other than in progress counts as completed.
            wbCalculate.ActiveSheet = wsCalculateInProgress
        Else
            wbCalculate.ActiveSheet = wsCalculateCompleted
        End If
    End Sub

    Private Sub ucCompletionCalculationMethod_requestWsContract(ByRef wsContract As classContractBase) Handles ucCompletionCalculationMethod.requestWsContract
        ' provides the contract of the active row to the sub editor
        If Equals(wbInput.ActiveSheet, wsInputInProgress) Then
            ' Gives the sub-editor the contract on the active row of the active input sheet;
            ' wsContract is left unchanged for any other sheet.
            wsContract = getWsContractInProgress(wsInputInProgress.ActiveRowIndex)
        ElseIf Equals(wbInput.ActiveSheet, wsInputCompleted) Then
            wsContract = getWsCompletedContract(wsInputCompleted.ActiveRowIndex)
        End If
    End Sub

    Private Sub userZooming(sender As Object, e As ZoomEventArgs) Handles wbInput.UserZooming, wbCalculate.UserZooming
        ' synchs the zoom of the input and calculate workbooks
        If Not sender.Equals(wbInput) Then
            wbInput.ZoomFactor = e.NewZoomFactor
        Else
            wbCalculate.ZoomFactor = e.NewZoomFactor
        End If
    End Sub

    Private Sub zoomingComplete(sender As Object, e As EventArgs)
        ' Copies the input zoom to the calculate sheet, or to the calculate workbook when it has
        ' no active sheet.
        If IsNothing(wbCalculate.ActiveSheet) Then
            wbCalculate.ZoomFactor = wbInput.ZoomFactor
        Else
            wbCalculate.ActiveSheet.ZoomFactor = wbInput.ActiveSheet.ZoomFactor
        End If
    End Sub

#End Region

#End Region

#End Region

#Region "context menu"

    Private WithEvents wbInputWbMouseHelper As classWbMouseHelper

    Private WithEvents wbCalculateWbMouseHelper As classWbMouseHelper

    Private WithEvents cmWbContract As classCmWbContract

    Private WithEvents cmWbContractsSort As classCmWbContractsSort

#End Region

#Region "form controls"

#Region "worksheets"

    ' common objects look and feel
    Public focusRenderer As New FlatFocusIndicatorRenderer
    Private PrimaryLostFocusIndicator As New classWbLostFocusIndicator
    Private SecondaryLostFocusIndicator As New classWbLostFocusIndicatorBlank

    Friend WithEvents wbInput As FpSpread
    Friend WithEvents wsInputInProgress As SheetView
    Friend WithEvents wsInputCompleted As SheetView

    Friend WithEvents wbCalculate As FpSpread
    Friend WithEvents wsCalculateInProgress As SheetView
    Friend WithEvents wsCalculateCompleted As SheetView

    Public Sub initialize()

        ' GetCultureInfo returns a read-only culture; the clone can be changed. Currency shows no
        ' decimals, with the symbol in front and negatives in parentheses: 1234 shows as $1,234
        ' and -1234 as ($1,234). Percentages show two decimals with the sign after the number:
        ' 0.1234 shows as 12.34% and -0.05 as -5.00%.
        cultureInfo = CultureInfo.GetCultureInfo("en-US").Clone
        cultureInfo.NumberFormat.CurrencyDecimalDigits = 0
        cultureInfo.NumberFormat.CurrencyPositivePattern = 0
        cultureInfo.NumberFormat.CurrencyNegativePattern = 0
        cultureInfo.NumberFormat.PercentPositivePattern = 1
        cultureInfo.NumberFormat.PercentNegativePattern = 1
        cultureInfo.NumberFormat.PercentDecimalDigits = 2

        ' initializes the contract input workbook
        wbInput = wbGeneral.getWbSimple()
        wbInput.Name = "wbInput"
        wbInput.TitleInfo.Text = "Input"
        ' setWb clears the sheet collection, so sheets are added only after it runs. Settings
        ' below that differ from setWb must also come after it.
        wbGeneral.setWb(wbInput)
        setWb(wbInput)
        wbInput.TabStripPlacement = FarPoint.Win.Spread.TabStripPlacement.Top
        ' The input workbook has no vertical scroll bar; its top row follows the calculate
        ' workbook through wb_TopChange.
        wbInput.VerticalScrollBarPolicy = ScrollBarPolicy.Never

        wbInputWbMouseHelper = New classWbMouseHelper(wbInput)

        ' initializes the contract calculate workbook
        wbCalculate = wbGeneral.getWbSimple()
        wbCalculate.Name = "wbCalculate"
        wbCalculate.TitleInfo.Text = "Calculate"
        wbGeneral.setWb(wbCalculate)
        setWb(wbCalculate)
        wbCalculate.VerticalScrollBarPolicy = ScrollBarPolicy.AsNeeded
        wbCalculate.TabStripPolicy = TabStripPolicy.Always

        wbCalculateWbMouseHelper = New classWbMouseHelper(wbCalculate)

        ' initializes the input contract sheets
        wsInputInProgress = New SheetView
        wsInputCompleted = New SheetView

        wbInput.Sheets.Add(wsInputInProgress)
        wbInput.Sheets.Add(wsInputCompleted)

        ' initializes the calculate contract sheets
        wsCalculateInProgress = New SheetView
        wsCalculateCompleted = New SheetView

        wbCalculate.Sheets.Add(wsCalculateInProgress)
        wbCalculate.Sheets.Add(wsCalculateCompleted)

        ' initializes the worksheets
        setWs(wsInputInProgress) : wsInputInProgress.TitleInfo.Text = "in progress"
        setWs(wsInputCompleted) : wsInputCompleted.TitleInfo.Text = "completed"

        setWs(wsCalculateInProgress) : wsCalculateInProgress.TitleInfo.Text = "in progress"
        setWs(wsCalculateCompleted) : wsCalculateCompleted.TitleInfo.Text = "completed"

        ' Calculate sheets have no row header column. Contract numbers appear only on the input
        ' sheets, and setRowHeaders ignores the calculate sheets.
        wsCalculateInProgress.RowHeader.ColumnCount = 0
        wsCalculateCompleted.RowHeader.ColumnCount = 0

        ' sets data for the worksheets - partially set in the splitter panel part of initialize
        refreshWorksheets()

        ' initializes the split containers
        initializeSplitterPanel()

        AddHandler wbGeneral.wbRecalculateRequested, AddressOf wbRecalculateRequested
        AddHandler wbGeneral.wbOptimizeRequested, AddressOf wbOptimizeRequested

        AddHandler wbGeneral.wbSettings.PropertyChanged, AddressOf wbSettings_PropertyChanged

        ' initializes the theme controller for the form   
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged

        ' initializes the fonts for the form
        AddHandler sysGeneral.fonts.displayFontsChanged, AddressOf fonts_displayFontsChanged

        ' initializes the required controls and theme
        refreshDpi()
        refreshFonts()

        ' initializes contract comparitor
        contractInProgressComparitor.sortPropertyName = "ContractNumber"
        contractInProgressComparitor.sortAscending = True
        completedContractComparitor.sortPropertyName = "ContractNumber"
        completedContractComparitor.sortAscending = True

        ' sets the theme of the form
        themeController.SetTheme(scContracts, "(default)")

        wbGeneral.wbSettings.skinWorkbooks({wbInput, wbCalculate})
        refreshTheme()

    End Sub

    Private Sub wbRecalculateRequested(sender As Object, allWorksheets As Boolean)
        If allWorksheets Then
            recalculate()
        Else
            wbInput.ActiveSheet.RecalculateAll()
            wbCalculate.ActiveSheet.RecalculateAll()
        End If
    End Sub

    Private Sub recalculate()
        wsInputInProgress.RecalculateAll()
        wsCalculateInProgress.RecalculateAll()
        wsInputCompleted.RecalculateAll()
        wsCalculateCompleted.RecalculateAll()
    End Sub

    Private Sub wbInput_ColumnWidthChanged(sender As Object, e As FarPoint.Win.Spread.ColumnWidthChangedEventArgs) Handles wbInput.ColumnWidthChanged
        If e.Header Then Exit Sub
        Dim wbColumnWidthChanged = DirectCast(sender, FpSpread)
        Dim ws = wbColumnWidthChanged.ActiveSheet
        For Each columnWidthChangeExtents As ColumnWidthChangeExtents In e.ColumnList
            For columnIndex = columnWidthChangeExtents.FirstColumn To columnWidthChangeExtents.LastColumn
                ' A manual width change clears optimize, so a non-forced optimize keeps the user's
                ' width and a forced one brings back automatic widths. Only wbInput raises this.
                DirectCast(ws.ColumnHeader.Cells(0, columnIndex).Value, classContractWsColumn).optimize = False
            Next
        Next
    End Sub

    Private Sub wb_gotFocus(sender As Object, e As EventArgs) Handles wbInput.GotFocus, wbCalculate.GotFocus
        ' if the selected workbook is not the calculate workbook, the user has selected a cell in the input workbook
        If sender.Equals(wbCalculate) Then
            ' makes the calculate wb primary 
            wbInput.FocusRenderer = SecondaryLostFocusIndicator
            wbCalculate.FocusRenderer = focusRenderer
        Else
            ' makes the input wb primary 
            wbInput.FocusRenderer = focusRenderer
            wbCalculate.FocusRenderer = SecondaryLostFocusIndicator
        End If
    End Sub

    Private Sub wb_EnterCell(sender As Object, e As EnterCellEventArgs) Handles wbInput.EnterCell
    End Sub

    Private Sub wbInput_RowDragMoveCompleted(sender As Object, e As DragMoveCompletedEventArgs) Handles wbInput.RowDragMoveCompleted
        ' synchs the drag performed in the input workbook with the calculate workbook
        If Equals(wbInput.ActiveSheet, wsInputInProgress) Then
            ' Row drags are mirrored so the same contract stays on the same row in both workbooks.
            wsCalculateInProgress.MoveRow(e.FromIndex, e.ToIndex, e.Count, False)
            wsCalculateInProgress.ActiveRowIndex = e.ToIndex
        Else
            wsCalculateCompleted.MoveRow(e.FromIndex, e.ToIndex, e.Count, False)
            wsCalculateCompleted.ActiveRowIndex = e.ToIndex
        End If
    End Sub

    Private Sub WbMouseHelper_mouseItemChanged(sender As Object, e As classWbMouseHelper.classWbMouseEventArgs) Handles wbInputWbMouseHelper.mouseItemChanged, wbCalculateWbMouseHelper.mouseItemChanged

        ' doesn't show the tooltip while a context menu is shown
        If cmWbContract.poppedUp OrElse cmWbContractsSort.poppedUp Then Exit Sub

        ' header tooltips tell what a contract or column is, so they show as info tooltips
        e.toolTipType = enumTooltipType.info
        Select Case e.cellInfo.HitTestType
            Case HitTestType.RowHeader
                ' only interested if the mouse is over a row
                If e.cellInfo.rowIndex < 0 Then Exit Sub

                Dim contractInProgress As classContractInProgress
                If Equals(e.cellInfo.ws, wsInputInProgress) Then
                    contractInProgress = getWsContractInProgress(e.cellInfo.rowIndex)
                    e.tooltip = contractInProgress.getToolTip
                Else
                    Dim completedContract As classCompletedContract = getWsCompletedContract(e.cellInfo.rowIndex)
                    e.tooltip = completedContract.getToolTip
                End If

            Case HitTestType.ColumnHeader
                ' only interested if the mouse is over a column
                If e.cellInfo.columnIndex < 0 Then Exit Sub

                ' gets the column information at the mouse location
                Dim wsColumn = TryCast(e.cellInfo.ws.ColumnHeader.Cells(0, e.cellInfo.columnIndex).Value, classContractWsColumn)
                If IsNothing(wsColumn) Then Exit Sub
                e.tooltip = wsColumn.getToolTip

        End Select

    End Sub

    Private Sub cmWbContract_popup(sender As Object, e As EventArgs) Handles cmWbContract.popup, cmWbContractsSort.popup
        ' hides any tooltip that may be displayed
        tooltips.hide()
    End Sub

    Private Sub wbSettings_PropertyChanged(sender As Object, e As EventArgs)
        wbGeneral.wbSettings.skinWorkbooks({wbInput, wbCalculate})
    End Sub

    Private Sub applicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub

    Private Sub fonts_displayFontsChanged(sender As Object, f As classFonts.classFontGroup)
        refreshFonts()
    End Sub

    Private Sub wbInput_GotFocus(sender As Object, e As EventArgs) Handles wbInput.GotFocus, wbCalculate.GotFocus
        Dim wb = DirectCast(sender, FpSpread)
        Console.WriteLine("wbInput_GotFocus:{0}", wb.Name)
        ' The zoom helper always tracks wbInput, whichever workbook gets focus; zoomingComplete
        ' then copies the input zoom to the calculate workbook.
        sysGeneral.wbZoomHelper.wb = wbInput
    End Sub

    Private Sub wb_LostFocus(sender As Object, e As EventArgs) Handles wbInput.LostFocus, wbCalculate.LostFocus
        Dim wb = DirectCast(sender, FpSpread)
        Console.WriteLine("wbLostFocus:{0}", wb.Name)
    End Sub

#End Region

#Region "workbooks"

    ''' <summary>
    ''' Initializes the workbooks on the form
    ''' </summary>
    ''' <param name="wb"></param>
    Private Sub setWb(wb As FpSpread)
        ' initializes the workbooks
        wb.Dock = DockStyle.Fill
        wb.Sheets.Clear()

        wb.AutoClipboard = True
        wb.ButtonDrawMode = FarPoint.Win.Spread.ButtonDrawModes.CurrentRow

        wb.HorizontalScrollBarPolicy = ScrollBarPolicy.Always
        wb.VerticalScrollBarPolicy = ScrollBarPolicy.Always
        wb.TabStripPolicy = TabStripPolicy.AsNeeded
        wb.TabStripPlacement = TabStripPlacement.Top

        ' control operational defaults
        wb.AutoFitRowOptions = PreferredSizeRowOptions.Default
        wb.AutoFitColumnOptions = PreferredSizeColumnOptions.Default
        wb.AllowRowMove = True
        wb.AllowColumnMove = True
        wb.LegacyBehaviors =
            LegacyBehaviors.CopyPasteCannotSplitMergedCells Or
            LegacyBehaviors.CopySubtotalCollapseOutlines Or
            LegacyBehaviors.FocusRenderer Or
            LegacyBehaviors.MultiDiscontinuousRange Or
            LegacyBehaviors.NoSparklineUngroup Or
            LegacyBehaviors.StandardCutMoveRowColumn
        wb.EditModeReplace = True
        wb.TabStripInsertTab = False

    End Sub

    ''' <summary>
    ''' Initializes the form level variables to Nothing, initializes the common objects for all worksheets
    ''' </summary>
    ''' <param name="ws"></param>
    Private Sub setWs(ws As SheetView)
        ' initializes the worksheet to contain 0 rows for DataSource binding
        ws.RowCount = 0

        ' sets the workbook functions
        ws.ClearCustomFunctions()
        ' The footer totals built in refreshWorksheet are R1C1 formulas and need this reference
        ' style.
        ws.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1

        ' row header
        ws.RowHeader.AutoText = HeaderAutoText.Blank
        ws.RowHeader.Columns(0).Renderer = New classRowHeaderRenderer(ws)
        ws.RowHeader.Columns(0).CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
        ws.RowHeader.Columns(0).HorizontalAlignment = CellHorizontalAlignment.Left
        ws.RowHeader.Columns(0).VerticalAlignment = CellVerticalAlignment.Bottom

        ws.RowHeader.Columns(0).Resizable = True

        ' column header
        ws.ColumnHeader.Rows(0).Resizable = True
        ws.ColumnHeader.Rows(0).Renderer = New classColumnHeaderRenderer(ws)
        ws.ColumnHeader.Rows(0).CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
        ws.ColumnFooter.Visible = True

        ' The sheet keeps the cell types assigned to each column in refreshWorksheet instead of
        ' types chosen from the bound data.
        ws.DataAutoCellTypes = False

        ' grid lines
        ws.HorizontalGridLine = wbSettings.horizontalGridLine
        ws.VerticalGridLine = wbSettings.verticalGridLine

    End Sub

#End Region

#End Region

#Region "optimize"

    Private Sub wbOptimizeRequested(sender As Object, allWorksheets As Boolean)
        wbInput.SuspendLayout()
        wbCalculate.SuspendLayout()

        Dim sw = New Stopwatch
        sw.Start()
        optimize(True)
        sw.Stop()
        Console.WriteLine("optimize ms:{0}", sw.ElapsedMilliseconds)

        wbInput.ResumeLayout()
        wbCalculate.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Forces optimization of the input and calculation worksheets
    ''' </summary>
    ''' <param name="force"></param>
    Public Sub optimize(force As Boolean)
        optimize(wsInputInProgress, wsCalculateInProgress, force)
        optimize(wsInputCompleted, wsCalculateCompleted, force)
    End Sub

    ''' <summary>
    ''' Optimizes the pair of input and calculate worksheets
    ''' </summary>
    ''' <param name="wsInput"></param>
    ''' <param name="wsCalculate"></param>
    Private Sub optimize(wsInput As SheetView,
                         wsCalculate As SheetView,
                         force As Boolean)
        optimizeColumns(wsInput, force)
        optimizeColumns(wsCalculate, force)

        ' uses the maximum header height and sets both  headers to this size
        Dim maxHeaderHeight = Math.Max(wsInput.ColumnHeader.Rows(0).GetPreferredHeight(), wsCalculate.ColumnHeader.Rows(0).GetPreferredHeight())
        ' Only the input sheet has a row header column to size.
        wsInput.RowHeader.Columns(0).Width = wsInput.RowHeader.Columns(0).GetPreferredWidth()
        wsInput.ColumnHeader.Rows(0).Height = maxHeaderHeight
        wsCalculate.ColumnHeader.Rows(0).Height = maxHeaderHeight
        For rowIndex = 0 To wsInput.RowCount - 1
            Dim maxRowHeight = Math.Max(wsInput.Rows(rowIndex).GetPreferredHeight(), wsCalculate.Rows(rowIndex).GetPreferredHeight())
            wsInput.Rows(rowIndex).Height = maxRowHeight
            wsCalculate.Rows(rowIndex).Height = maxRowHeight
        Next

        Dim maxFooterHeight = Math.Max(wsInput.ColumnFooter.Rows(0).GetPreferredHeight(), wsCalculate.ColumnFooter.Rows(0).GetPreferredHeight())
        wsInput.ColumnFooter.Rows(0).Height = maxFooterHeight
        wsCalculate.ColumnFooter.Rows(0).Height = maxFooterHeight

    End Sub

    Public Sub optimizeRow(wsInput As SheetView,
                           wsCalculate As SheetView,
                           rowIndex As Integer)
        ' optimize the input and calculate worksheet row heights
        Dim rowHeigh = wsInput.Rows(rowIndex).GetPreferredHeight
        Using g = wsInput.FpSpread.CreateGraphics
            For columnIndex = 0 To wsInput.ColumnCount - 1
                Dim c = wsInput.Cells(rowIndex, columnIndex)
                Dim col = wsInput.Columns(columnIndex)

                Dim rn As IRenderer = Nothing
                If c.Renderer Is Nothing Then
                    rn = col.Renderer
                Else
                    rn = c.Renderer
                End If

                If IsNothing(rn) Then
                    Console.WriteLine("cellSize:{0}", "missing renderer")
                    Continue For
                End If

                Dim appearance As New FarPoint.Win.Spread.Appearance
                appearance.Font = sysGeneral.fonts.fontGroupDisplay.body

                Dim cellSize = rn.GetPreferredSize(g,
                                                   Nothing,
                                                   appearance,
                                                   c.Value,
                                                   wsInput.ZoomFactor)
                Console.WriteLine("cellSize:{0}", cellSize)
            Next
        End Using


    End Sub

    ''' <summary>
    ''' Optimizes the column widths in the columns on the passed worksheet
    ''' </summary>
    ''' <param name="ws"></param>
    Private Sub optimizeColumns(ws As SheetView,
                                force As Boolean)
        For columnIndex = 0 To ws.ColumnCount - 1

            Dim wsColumn As classContractWsColumn = ws.ColumnHeader.Cells(0, columnIndex).Value

            If force OrElse wsColumn.optimize Then
                ws.Columns(columnIndex).Width = ws.Columns(columnIndex).GetPreferredWidth()
                ' Forcing also turns automatic sizing back on for columns the user had resized.
                wsColumn.optimize = True
            End If

        Next

    End Sub

#End Region

#Region "worksheet"

#Region "load ws"

    ''' <summary>
    ''' Initializes the worksheets for the input, calculation and optionally data manager input workbooks
    ''' They have an integrated relationship
    ''' </summary>
    Private Sub refreshWorksheets()

        ' initializes the worksheets
        Dim xeSchedules = XDocument.Parse(My.Resources.contractScheduleColumns).Element("schedules")

        ' initializes the contract worksheets
        Dim xeInput = xeSchedules.Element("contractsInput")
        refreshWorksheet(wsInputInProgress, xeInput, "In progress")
        refreshWorksheet(wsInputCompleted, xeInput, "Completed")

        Dim xeCalculate = xeSchedules.Element("contractsInProgressCalculate")
        refreshWorksheet(wsCalculateInProgress, xeCalculate, "In progress")

        xeCalculate = xeSchedules.Element("completedContractsCalculate")
        refreshWorksheet(wsCalculateCompleted, xeCalculate, "Completed")

        optimize(True)

    End Sub

    Private Sub refreshWorksheet(ws As SheetView,
                                 xeSchedule As XElement,
                                 sheetName As String
                                 )

        ' The name is set first because the footer formulas below include it.
        ws.SheetName = sheetName

        ' Columns come from the XML definitions and are bound only through DataField.
        ws.AutoGenerateColumns = False
        ws.DataAutoSizeColumns = False

        ' sets the column definitions in order
        Dim wsColumns As IEnumerable(Of classContractWsColumn) = (From xeColumn In xeSchedule.Elements("column") Select New classContractWsColumn(ws, xeColumn)).OrderBy(Function(wsColumn) wsColumn.order)
        ws.ColumnCount = wsColumns.Count

        ' initializes cell types that can be used to set the column types
        Dim ctText As New TextCellType

        ctCurrency = New classNumericCellType(cultureInfo, enumWsValueType.currency, Nothing, enumWsFormatSettings.hideSign)
        With ctCurrency
            ' Values are whole units between -999,999,999 and 999,999,999.
            .MinimumValue = MINIMUM_CURRENCY_VALUE
            .MaximumValue = MAXIMUM_CURRENCY_VALUE
            .DecimalPlaces = 0
            .ShowCurrencySymbol = False
            .ShowSeparator = True
        End With

        ' Same limits with the currency symbol. wsSetCurrencyFormatWithSymbol applies this type to
        ' row 0. Each call replaces the field, so it holds the instance built for the last sheet
        ' processed.
        ctCurrencyWithSymbol = New classNumericCellType(cultureInfo, enumWsValueType.currency, Nothing, enumWsFormatSettings.none)
        With ctCurrencyWithSymbol
            .MinimumValue = MINIMUM_CURRENCY_VALUE
            .MaximumValue = MAXIMUM_CURRENCY_VALUE
            .DecimalPlaces = 0
            .ShowCurrencySymbol = True
            .ShowSeparator = True
        End With

        Dim ctCurrencyRatio As New classNumericCellType(cultureInfo, enumWsValueType.ratio, Nothing, enumWsFormatSettings.none)
        With ctCurrencyRatio
            .MinimumValue = -999999999
            .MaximumValue = 999999999
            .DecimalPlaces = 0
            .ShowSeparator = True
        End With

        Dim ctPercent As New PercentCellType
        ctPercent.SetCurrentCulture(cultureInfo)
        With ctPercent
            .MinimumValue = MINIMUM_PERCENT_VALUE
            .MaximumValue = MAXIMUM_PERCENT_VALUE
            .ShowSeparator = True
            .FixedPoint = True
            .StringTrim = StringTrimming.EllipsisCharacter
        End With

        ' ucCompletionCalculationMethod, kept hidden in spInput, is the drop-down sub-editor for
        ' subeditor columns; it gets the active row's contract through requestWsContract.
        ctCompletionCalculationMethod = New TextCellType
        ctCompletionCalculationMethod.DropDownButton = True
        ctCompletionCalculationMethod.SubEditor = ucCompletionCalculationMethod

        ' initializes the column footer renderers
        Dim columnFooterRendererCurrencyRatio As classNumericColumnFooterRenderer =
            New classNumericColumnFooterRenderer(ws,
                                                 cultureInfo,
                                                 enumWsValueType.ratio,
                                                 Nothing,
                                                 enumWsFormatSettings.none)

        Dim columnFooterRendererCurrencyWithSymbol As classNumericColumnFooterRenderer =
            New classNumericColumnFooterRenderer(ws,
                                                 cultureInfo,
                                                 enumWsValueType.currency,
                                                 Nothing,
                                                 enumWsFormatSettings.none)

        Dim columnFooterRendererPercent As classNumericColumnFooterRenderer =
            New classNumericColumnFooterRenderer(ws,
                                                 cultureInfo,
                                                 enumWsValueType.percent,
                                                 2,
                                                 enumWsFormatSettings.none)
        Dim columnFooterRendererBlank As New FlatColumnFooterRenderer

        ' sets the row header top padding 
        ' - applied only to column header as there are no cell values to better adjust to the window size
        ws.ColumnHeader.Rows(0).CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
        ws.ColumnFooter.Rows(0).HorizontalAlignment = CellHorizontalAlignment.Right
        ws.ColumnFooter.Rows(0).VerticalAlignment = CellVerticalAlignment.Top

        For iCol As Integer = 0 To wsColumns.Count - 1
            Dim wsColumn As classContractWsColumn = wsColumns(iCol)
            ' Setting cell stores the column object in the header and applies its alignments to
            ' the header cell and the column.
            wsColumn.cell = ws.ColumnHeader.Cells(0, iCol)

            ' sets the data field      

            ws.Columns(iCol).DataField = wsColumn.name.Substring(wsColumn.name.IndexOf(":") + 1)

            ' sets the column tag - user to set the corresponding facts.id element
            ws.Columns(iCol).Tag = wsColumn.id

            ' sets the column type based on the wsValueType enum for the column
            Select Case wsColumn.wsValueType
                Case enumWsValueType.currency
                    ws.Columns(iCol).CellType = ctCurrency
                Case enumWsValueType.percent
                    ws.Columns(iCol).CellType = ctPercent
                Case enumWsValueType.ratio
                    ws.Columns(iCol).CellType = ctCurrencyRatio
                Case enumWsValueType.list
                    Dim ct = getComboCellTypeFromEnum(GetType(enumContractCompletionCalculationMethod))
                    ct.tag = wsColumn
                    ' The enumeration column can only be chosen from its list, and no drop-down
                    ' button is drawn.
                    ct.Editable = False
                    ct.DropDownOptions = DropDownOptions.NoButton
                    ws.Columns(iCol).CellType = ct
                Case enumWsValueType.subeditor
                    ws.Columns(iCol).CellType = ctCompletionCalculationMethod
                Case Else
                    ws.Columns(iCol).CellType = ctText
            End Select

            ' adjustment columns show only in adjust mode, as the mode property sets them
            If wsColumn.columnType = "adjust" Then ws.Columns(iCol).Visible = showAdjustments : ws.Columns(iCol).Resizable = showAdjustments

            ' sets the column padding
            ws.Columns(iCol).CellPadding = New CellPadding(twipsToPixels(defaultValueCellPaddingInTwips))

            ' sets the column alignment
            ws.Columns(iCol).HorizontalAlignment = alignmentToHorizontalAlignment(wsColumn.valueAlignment, enumAlignment.HAlignLeft)
            ws.Columns(iCol).VerticalAlignment = alignmentToVerticalAlignment(wsColumn.valueAlignment, enumAlignment.VAlignMiddle)

            ' sets the column footer cell padding
            ws.ColumnFooter.Rows(0).CellPadding = New CellPadding(twipsToPixels(defaultValueCellPaddingInTwips))

            ' sets the column footer for this column
            With ws.ColumnFooter.Cells(0, iCol)

                ' A footer of "blank", in any case, gets the blank renderer and no formula. This
                ' is also the default when the XML has no footer attribute.
                If wsColumn.footer.ToLower = "blank" Then
                    ws.ColumnFooter.Cells(0, iCol).Renderer = columnFooterRendererBlank
                Else

                    ' sets the column footer renderer based on the column cell type
                    Select Case wsColumn.wsValueType
                        ' Columns of other value types get no numeric footer renderer.
                        Case enumWsValueType.currency
                            ws.ColumnFooter.Cells(0, iCol).Renderer = columnFooterRendererCurrencyWithSymbol
                        Case enumWsValueType.percent
                            ws.ColumnFooter.Cells(0, iCol).Renderer = columnFooterRendererPercent
                        Case enumWsValueType.ratio
                            ws.ColumnFooter.Cells(0, iCol).Renderer = columnFooterRendererCurrencyRatio
                    End Select

                    ' sets the column value
                    If wsColumn.footer.ToLower = "total" Then
                        ' The footer formula uses R1C1 notation, which setWs turns on; "C" plus a
                        ' one-based column number means the whole column. For iCol = 2 on the "In
                        ' progress" sheet this gives SUM('In progress'!C3). The sheet name is
                        ' quoted because the names contain a space, and it has to be set before
                        ' this point, which the first line of this method does.
                        .Formula = "SUM('" & ws.SheetName & "'!C" & (iCol + 1).ToString & ")"
                    ElseIf wsColumn.footer.IndexOf("Calculate") > -1 Then
                        .Formula = getStringBoundedBy(wsColumn.footer, "{", "}")
                    End If

                End If

                .HorizontalAlignment = alignmentToHorizontalAlignment(wsColumn.valueAlignment, enumAlignment.HAlignLeft)
                .VerticalAlignment = alignmentToVerticalAlignment(wsColumn.valueAlignment, enumAlignment.VAlignMiddle)
                .CellPadding = New CellPadding(twipsToPixels(defaultValueCellPaddingInTwips))

            End With

        Next

    End Sub

#End Region

#End Region

#Region "format"

    Private Sub refreshTheme()

        setSplitContainer(scContracts, True)

        scContracts.BackColor = getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background")
        spInput.BackColor = getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background")
        spCalculations.BackColor = getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background")

    End Sub

    ''' <summary>
    ''' Handles changes in the VB.Net form dpi setting.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshDpi()

        setSplitContainer(scContracts, True)

        ' updates workbooks that can display scroll bars
        wbInput.HorizontalScrollBarHeight = SystemInformation.HorizontalScrollBarHeight

        wbCalculate.HorizontalScrollBarHeight = SystemInformation.HorizontalScrollBarHeight
        wbCalculate.VerticalScrollBarWidth = SystemInformation.VerticalScrollBarWidth
    End Sub

    Private Sub refreshFonts()

        setSplitContainer(scContracts, True)

        ' update the worksheet fonts
        wsInputInProgress.Columns(-1).Font = sysGeneral.fonts.fontGroupDisplay.body
        wsInputCompleted.Columns(-1).Font = sysGeneral.fonts.fontGroupDisplay.body

        wsCalculateInProgress.Columns(-1).Font = sysGeneral.fonts.fontGroupDisplay.body
        wsCalculateCompleted.Columns(-1).Font = sysGeneral.fonts.fontGroupDisplay.body

        wsInputInProgress.Columns(-1).LockFont = sysGeneral.fonts.fontGroupDisplay.body
        wsInputCompleted.Columns(-1).LockFont = sysGeneral.fonts.fontGroupDisplay.body

        wsCalculateInProgress.Columns(-1).LockFont = sysGeneral.fonts.fontGroupDisplay.body
        wsCalculateCompleted.Columns(-1).LockFont = sysGeneral.fonts.fontGroupDisplay.body

    End Sub

    ''' <summary>
    ''' Initiatlizes the splitter panels
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub initializeSplitterPanel()

        ' initializes process summary controls
        With scContracts
            .AutoSizeElement = C1.Framework.AutoSizeElement.Both
            .Dock = DockStyle.Fill
            .Location = New System.Drawing.Point(0, 0)
            .Margin = New Padding(4, 5, 4, 5)
            .Name = "scContracts"
            .Panels.Add(spInput)
            .Panels.Add(spCalculations)
            .Size = New System.Drawing.Size(1288, 702)
            .TabIndex = 3
            .ToolTipGradient = C1.Win.C1SplitContainer.ToolTipGradient.None
            .UseParentVisualStyle = False
        End With

        ' initializes spInput
        With spInput
            .Controls.Add(wbInput)
            .Controls.Add(ucCompletionCalculationMethod)
            ' The sub-editor is brought in front of wbInput and stays hidden until it is used.
            ucCompletionCalculationMethod.BringToFront()
            ucCompletionCalculationMethod.Visible = False
            .Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
            .Height = 702
            .KeepRelativeSize = False
            .Location = New System.Drawing.Point(0, 21)
            .MinHeight = 61
            .MinWidth = 61
            .Name = "spInput"
            .Size = New System.Drawing.Size(697, 681)
            .SizeRatio = 54.283
            .TabIndex = 0
            .Text = "Input"
            .Width = 697
        End With

        ' initializes spCalculations
        With spCalculations
            .Controls.Add(wbCalculate)
            .Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
            .Height = 702
            .KeepRelativeSize = False
            .Location = New System.Drawing.Point(701, 21)
            .MinHeight = 61
            .MinWidth = 61
            .Name = "spCalculations"
            .ResizeWhileDragging = True
            .ShowCloseButton = True
            .Size = New System.Drawing.Size(587, 681)
            .TabIndex = 1
            .Text = "Calculations"
            .Width = 587
        End With

    End Sub


#End Region

#Region "input"

    Private Sub setINBCurrency(inb As C1.Win.C1InputPanel.InputNumericBox)
        ' Whole amounts from 0 to 999,999,999.
        inb.DecimalPlaces = 0
        inb.Maximum = CLng(999999999)
        inb.Minimum = 0
    End Sub

    Private Sub setINBPercent(inb As C1.Win.C1InputPanel.InputNumericBox)
        ' A fraction from 0 to 1 with two decimals, where 1 means 100%.
        inb.DecimalPlaces = 2
        inb.Maximum = 1
        inb.Minimum = 0
    End Sub

#End Region

End Class
