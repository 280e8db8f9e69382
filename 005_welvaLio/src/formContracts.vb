' Shows a company's contracts in an editable spreadsheet grid and reports, through the cancelled
' and updateRecords properties, whether the user wants the edits applied. The constructor builds
' the grid and its columns from an XML column list made in code, so the grid exists before
' anything is bound to it. Setting instance then binds a sorted list of edit contracts, one grid
' row per list item, and each row header holds its row's object. The New, Remove and Undo buttons
' change that bound list in place, and Ok or Cancel checks the list for changes, asks for
' confirmation and closes the form.
Imports System.Globalization
Imports libCommon
Imports libCommon.enumWsValueType
Imports libCommon.enumWsFormatSettings
Imports libCommon.moduleLibrary
Imports libCommon.moduleSysGraphics
Imports libCommon.moduleSysEnums
Imports libCommon.moduleWbGeneral
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports libInstance
Imports libInstance.classContracts
Imports libInstance.classWbContracts

Public Class formContracts

    Private _instance As classInstance
    ''' <summary>
    ''' Bound to the grid by refreshData and read again by the Ok and Cancel handlers. It stays
    ''' Nothing until instance is set.
    ''' </summary>
    Public editContracts As List(Of classEditContract)

    ''' <summary>
    ''' Property initializers run before the constructor body, so this is still Nothing when
    ''' initialize runs and the thread default UI culture is used. Setting it after construction
    ''' does not rebuild the cell types.
    ''' </summary>
    Property cultureInfo As CultureInfo = Nothing
    Property cancelled As Boolean
    Property updateRecords As Boolean

    Property instance As classInstance
        Get
            Return _instance
        End Get
        Set(value As classInstance)
            _instance = value
            ' Every assignment rebinds the grid, including a second assignment of the same
            ' instance.
            refreshData()
        End Set
    End Property

    Private WithEvents wb As FpSpread
    Private WithEvents ws As SheetView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        initialize()

    End Sub

    Private Sub initialize()

        If IsNothing(cultureInfo) Then cultureInfo = CultureInfo.DefaultThreadCurrentUICulture
        refreshImages()

        ' Setup module level workbook and worksheets
        Dim xdContractsHeading = getContractListColumnHeadingDocument()
        ' The document root is <schedules>, so this returns the root element.
        Dim xeSchedule As XElement = xdContractsHeading.Element("schedules")

        wb = getWbSimple()
        setWb(wb)
        ws = New SheetView
        setWs(ws)
        wb.Sheets.Add(ws)
        wb.TabStripPolicy = TabStripPolicy.Always
        ' The grid is added in code rather than in the designer, and it is brought to the front so
        ' that designer controls do not cover it.
        Me.Controls.Add(wb)
        wb.BringToFront()

        Dim xeContractListSheet As XElement
        xeContractListSheet = xeSchedule.Element("contractList")
        refreshWorksheet(wb, ws, xeContractListSheet, "Contracts")

    End Sub

    Private Sub refreshImages()

        Using v As New classVectorGraphics

            Me.Icon = IconFactory.getIcon(My.Resources.svgContracts, Color.OrangeRed)
            v.setStatusBarItemImage(rbUndo, My.Resources.svgUndo, False)
            v.setStatusBarItemImage(rbNew, My.Resources.svgNew, False)
            v.setStatusBarItemImage(rbRemove, My.Resources.svgRemove, False)
            v.setStatusBarItemImage(rbOk, My.Resources.svgOk, False)
            v.setStatusBarItemImage(rbCancel, My.Resources.svgCancel, False)

        End Using

    End Sub

    Private Sub refreshData()

        ' Clears the old rows before rebinding, so an instance of Nothing leaves an empty grid.
        ws.RowCount = 0
        If IsNothing(_instance) Then

        Else
            editContracts = instance.contracts.getEditContractList
            ' The sorted list itself becomes the data source, so grid row r and editContracts(r)
            ' are the same item.
            editContracts.Sort(New classEditContract.classEditContractComparitor)
            ws.DataSource = editContracts
            For r = 0 To ws.RowCount - 1
                ' Gives each row header its row's edit contract, for the row header renderer
                ' assigned in refreshWorksheet. rbNew_Click does the same for added rows.
                ws.RowHeader.Cells(r, 0).Value = editContracts(r)
            Next
        End If
        wsOptimize(ws)

    End Sub

    Private Sub refreshWorksheet(
                wb As FpSpread,
                ws As SheetView,
                xeSchedule As XElement,
                sheetName As String
                )

        ' Configure new worksheet
        ws.SheetName = sheetName
        ' With automatic columns and cell types off, only the columns and cell types set below
        ' appear.
        ws.AutoGenerateColumns = False
        ws.DataAutoSizeColumns = False
        ws.DataAutoCellTypes = False
        ' Adding to the bound list is enabled for the rows that rbNew_Click appends through
        ' AddRowToDataSource.
        ws.DataAllowAddNew = True

        ' Populate worksheet with columns
        Dim xColumns As IEnumerable(Of classContractWsColumn) =
                    xeSchedule.Elements("column").Select(Function(xeColumn) New classContractWsColumn(ws, xeColumn))
        ' OrderBy is a stable sort. The two columns with order 5 (original contract amount and
        ' original estimated gross profit) therefore keep their document order and end up at
        ' indexes 5 and 6.
        Dim wsColumns As IEnumerable(Of classContractWsColumn) = xColumns.OrderBy(Function(wsColumn) wsColumn.order)
        ' The count comes from the column elements, nine here, and not from the columnCount
        ' attribute.
        ws.ColumnCount = wsColumns.Count

        ' Initialise conditional cell types and renderers
        Dim unboundTextCellType As New TextCellType

        Dim renderer As New classColumnHeaderRenderer(ws)
        ws.ColumnHeader.Rows(0).Renderer = renderer

        ' Whole numbers between -999,999,999 and 999,999,999, shown with group separators and no
        ' currency symbol. This type is used for columns whose wsValueType is number.
        Dim numberCellType As New classNumericCellType(cultureInfo, number, 0D, ytdFormatting)
        With numberCellType
            .MinimumValue = -999999999
            .MaximumValue = 999999999
            .DecimalPlaces = 0
            .ShowCurrencySymbol = False
            .ShowSeparator = True
        End With

        Dim itdCurrencyCellType As New classNumericCellType(cultureInfo, number, 0D, itdFormatting)
        With itdCurrencyCellType
            .MinimumValue = -999999999
            .MaximumValue = 999999999
            .DecimalPlaces = 0
            .ShowCurrencySymbol = True
            .ShowSeparator = True
        End With

        ' Used for currency columns, bounded by the library's currency limits, with no decimals
        ' and no symbol.
        Dim currencyCellType As New classNumericCellType(cultureInfo, currency, 0D, itdFormatting)
        With currencyCellType
            .MinimumValue = MINIMUM_CURRENCY_VALUE
            .MaximumValue = MAXIMUM_CURRENCY_VALUE
            .DecimalPlaces = 0
            .ShowCurrencySymbol = False
            .ShowSeparator = True
        End With

        Dim itdPercentCellType As New PercentCellType
        With itdPercentCellType
            .SetCurrentCulture(cultureInfo)
            .MinimumValue = MINIMUM_PERCENT_VALUE
            .MaximumValue = MAXIMUM_PERCENT_VALUE
            .ShowSeparator = True
            .FixedPoint = True
        End With

        Dim checkBoxCellType As New CheckBoxCellType
        With checkBoxCellType
            .TextAlign = FarPoint.Win.ButtonTextAlign.TextLeftPictRight
        End With

        Dim dateCellType As New DateTimeCellType
        With dateCellType
            .DateTimeFormat = DateTimeFormat.ShortDate
        End With

        ' Assign the row header renderer to the worksheet
        ws.RowHeader.Columns(0).Renderer = New classWsEditContractRowHeaderRenderer(ws)

        ' Header and value padding are stored in twips and converted to pixels for the grid.
        ws.ColumnHeader.Rows(0).CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)

        For i = 0 To wsColumns.Count - 1

            Dim column = wsColumns(i)

            ' Populate worksheet column with cell range information
            column.cell = ws.ColumnHeader.Cells(0, i)

            ' Binds the column to the part of its name after the colon, so "wip:ContractNumber"
            ' becomes "ContractNumber". A name without a colon, such as
            ' "MiscellaneousContractsFlag", gives IndexOf -1, and -1 + 1 = 0 keeps the whole name.
            ws.Columns(i).DataField = column.name.Substring(column.name.IndexOf(":") + 1)

            ' Make sure the column cellTypes are set correctly 
            Select Case column.wsValueType
                Case number
                    ws.Columns(i).CellType = numberCellType
                Case percent
                    ws.Columns(i).CellType = itdPercentCellType
                Case currency
                    ws.Columns(i).CellType = currencyCellType
                Case [date]
                    ws.Columns(i).CellType = dateCellType
                Case binary
                    ws.Columns(i).CellType = checkBoxCellType
                Case list

                    ' A list column gets a read-only drop-down built from the
                    ' completion-calculation-method enum, and its tag carries the column
                    ' definition.
                    Dim itdComboCellType As classComboBoxCellType = getComboCellTypeFromEnum(GetType(enumContractCompletionCalculationMethod))
                    itdComboCellType.tag = column
                    With itdComboCellType
                        .Editable = False
                        .DropDownOptions = FarPoint.Win.DropDownOptions.Style
                    End With
                    ws.Columns(i).CellType = itdComboCellType

                Case Else
                    ws.Columns(i).CellType = unboundTextCellType
            End Select

            ws.Columns(i).CellPadding = New CellPadding(twipsToPixels(defaultValueCellPaddingInTwips))
            ' In the XML, text and date columns ask for bottom-left alignment, and currency and
            ' flag columns ask for bottom-right.
            ws.Columns(i).HorizontalAlignment = alignmentToHorizontalAlignment(column.valueAlignment, enumAlignment.HAlignLeft)
            ws.Columns(i).VerticalAlignment = alignmentToVerticalAlignment(column.valueAlignment, enumAlignment.VAlignBottom)

        Next

    End Sub

    ''' <summary>
    ''' Builds the column definitions for the grid. Each column element gives its position (order),
    ''' the bound field (name, after the prefix), the header text and the wsValueType that
    ''' refreshWorksheet maps to a cell type.
    ''' </summary>
    Friend Function getContractListColumnHeadingDocument() As XDocument

        Dim xdSchedule = New XDocument(
            New XDeclaration("1.0", "utf-8", Nothing),
            Nothing
        )

        xdSchedule.Add(
            New XComment(" Generated by PeerZone v2.015 Beta ")
        )

        xdSchedule.Add(
              <schedules>
                  <contractList title="Input contracts" columnCount="8" footers="false">
                      <column
                          order="0"
                          source="contract"
                          id="wip_ContractNumber"
                          name="wip:ContractNumber"
                          header="Contract Number"
                          definition="Contract Identifier used by the filer. This can be a string value."
                          headerAlignment="bottomLeft"
                          wsValueType="text"
                          columnType="edit"
                          valueAlignment="bottomLeft"
                          footer="Blank"
                      />
                      <column
                          order="1"
                          source="contract"
                          id="wip_ContractName"
                          name="wip:ContractName"
                          header="Contract Name"
                          definition="Name of the contract."
                          headerAlignment="bottomLeft"
                          wsValueType="text"
                          columnType="edit"
                          valueAlignment="bottomLeft"
                          footer="Blank"
                      />
                      <column
                          order="2"
                          source="contract"
                          id="app_contractAwardDate"
                          name="app:contractAwardDate"
                          header="Award Date"
                          definition="The date recognized as when the contract was awarded"
                          headerAlignment="bottomLeft"
                          wsValueType="date"
                          columnType="edit"
                          valueAlignment="bottomLeft"
                          footer="Blank"
                      />
                      <column
                          order="3"
                          source="contract"
                          id="wip_ContractStartDate"
                          name="wip:ContractStartDate"
                          header="Start Date"
                          definition="The date recognized as when the contract was started"
                          headerAlignment="bottomLeft"
                          wsValueType="date"
                          columnType="edit"
                          valueAlignment="bottomLeft"
                          footer="Blank"
                      />
                      <column
                          order="4"
                          source="contract"
                          id="wip_ContractEndDate"
                          name="wip:ContractEndDate"
                          header="End Date"
                          definition="The date recognized as when the contract was completed"
                          headerAlignment="bottomLeft"
                          wsValueType="date"
                          columnType="edit"
                          valueAlignment="bottomLeft"
                          footer="Blank"
                      />
                      <column
                          order="5"
                          source="contract"
                          id="app_originalContractAmount"
                          name="app:originalContractAmount"
                          header="Original Contract Amount"
                          definition="The original value of the contract before any changes or extras"
                          headerAlignment="default"
                          wsValueType="currency"
                          columnType="edit"
                          valueAlignment="bottomRight"
                          footer="Blank"
                      />
                      <column
                          order="5"
                          source="contract"
                          id="app_originalEstimatedGrossProfit"
                          name="app:originalEstimatedGrossProfit"
                          header="Original Estimated Gross_Profit or_Fee"
                          definition="The original estimated gross profit or fee for the contract before any changes or extras"
                          headerAlignment="default"
                          wsValueType="currency"
                          columnType="edit"
                          valueAlignment="bottomRight"
                          footer="Blank"
                      />
                      <column
                          order="6"
                          source="contract"
                          id="wip_ContractBondedFlag"
                          name="wip:ContractBondedFlag"
                          header="Bonded"
                          definition="Is the contract bonded?"
                          headerAlignment="default"
                          wsValueType="binary"
                          columnType="edit"
                          valueAlignment="bottomRight"
                          footer="Blank"
                      />
                      <column
                          order="7"
                          source="contract"
                          id="wip_MiscellaneousContractsFlag"
                          name="MiscellaneousContractsFlag"
                          header="Misc."
                          definition="Are the values of this contract a combination of several small contracts?"
                          headerAlignment="default"
                          wsValueType="binary"
                          columnType="edit"
                          valueAlignment="bottomRight"
                          footer="Blank"
                      />
                  </contractList>
              </schedules>
        )

        Return xdSchedule

    End Function

    Private Sub formContracts_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case True
            ' F6 with no modifier keys re-runs the same sheet call that refreshData makes after
            ' binding. Handled stays False, so the key is not consumed.
            Case e.KeyCode = Keys.F6 And e.Modifiers = Keys.None
                wsOptimize(ws)
                e.Handled = False
        End Select

    End Sub

    Private Sub rbUndo_Click(sender As Object, e As EventArgs) Handles rbUndo.Click
        ' Ends any cell edit before the active row is reloaded.
        wb.EditMode = False
        undo()
    End Sub

    Private Sub undo()

        ' TryCast gives Nothing for an item that is not a classEditContract, and then nothing is
        ' reloaded, as with no active row (-1).
        Dim entity As classEditContract = If(ws.ActiveRowIndex > -1, TryCast(ws.DataSource(ws.ActiveRowIndex), classEditContract), Nothing)
        If IsNothing(entity) Then

        Else
            entity.reload()
            ' Reloading changes the object behind the row, so the row is repainted to show its
            ' reloaded values.
            ws.Rows(ws.ActiveRowIndex).Invalidate()

        End If

    End Sub

    Private Sub rbNew_Click(sender As Object, e As EventArgs) Handles rbNew.Click

        ' The current row count is the index of the new last row. The same index is used for the
        ' unbound row, the data source item and the row header.
        Dim r As Integer = ws.RowCount
        ws.AddUnboundRows(r, 1)
        Call ws.AddRowToDataSource(r, True)
        Dim ec As classEditContract = ws.DataSource(r)
        ' Links the new item to the instance's contract collection, so the instance must already
        ' be set.
        ec.contracts = instance.contracts
        ws.RowHeader.Cells(ws.RowCount - 1, 0).Value = ec

    End Sub

    Private Sub rbRemove_Click(sender As Object, e As EventArgs) Handles rbRemove.Click

        Dim r As Integer = ws.ActiveRowIndex
        If r > -1 Then
            Dim ec As classEditContract = ws.DataSource(r)
            ' Removal only toggles a flag: the row stays in the grid, and a second click marks it
            ' as kept again.
            ec.remove = Not ec.remove
            ws.Rows(r).Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Handles both Ok and Cancel. The sender decides which one, and both paths close without a
    ''' prompt when nothing has changed.
    ''' </summary>
    Private Sub rbOk_Click(sender As Object, e As EventArgs) Handles rbCancel.Click, rbOk.Click

        ' Are we cancelling?
        cancelled = Object.Equals(sender, rbCancel)

        ' Have any contracts been added, changed or removed?
        updateRecords = editContractsChanged()

        If updateRecords Then

            If cancelled Then

                ' Button2 (Cancel) is the default button, so pressing Enter keeps the form open.
                ' Choosing Cancel here leaves cancelled and updateRecords both True while the form
                ' stays open.
                Select Case _messageBox.Show("Any changes, additions or deletions will be ignored", "Contracts changed", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    Case DialogResult.OK
                        Me.Close()
                    Case Else

                End Select

            Else

                Select Case _messageBox.Show("Update, add and remove contracts", "Contracts changed", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    Case DialogResult.OK
                        Me.Close()
                    Case Else
                        ' the form stays open; closing it later applies nothing
                        updateRecords = False
                End Select

            End If

        Else

            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Stops at the first edit contract whose state recordStateUpdate accepts. An empty list gives
    ''' False, and editContracts must already be bound by setting instance.
    ''' </summary>
    Private Function editContractsChanged() As Boolean

        editContractsChanged = False

        For Each ec In editContracts
            If recordStateUpdate(ec.state) Then
                editContractsChanged = True
                Exit For
            Else

            End If
        Next

    End Function

    Private Sub rbDebug_Click(sender As Object, e As EventArgs) Handles rbDebug.Click

        debug2()

    End Sub

    Private Sub debug1()

        Dim dateCellType As New DateTimeCellType
        With dateCellType
            .DateTimeFormat = DateTimeFormat.ShortDate
        End With
        ' Index 3 is the Start Date column in the ordered column list.
        ws.Columns(3).CellType = dateCellType

    End Sub

    Private Sub debug2()

        Dim r As Integer = ws.ActiveRowIndex
        ' Does nothing when there is no active row (-1). Otherwise the active row's edit contract
        ' is passed to classContract.Validate with a local error level.
        If r > -1 Then
            Dim ec As classEditContract = ws.DataSource(r)
            Dim e As enumRecordErrorLevel
            classContract.Validate(ec, e)
        End If

    End Sub

End Class
