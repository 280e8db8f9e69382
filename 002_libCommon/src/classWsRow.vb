Imports System.Globalization
Imports FarPoint.Win.Spread

''' <summary>
''' Weight of a row in the formula being edited (see classWsFormulaHelper).
''' </summary>
Public Enum enumEditWeight
    negative = -1
    none = 0
    positive = 1
End Enum

''' <summary>
''' A worksheet row, held in its row header cell. A calculated row carries a calculation (the sum
''' of other rows by formulaObject, e.g. "+{a}-{b}") and the matching R1C1 row formula.
''' </summary>
Public Class classWsRow
    Inherits classWsAxis

    Public Property rowIndex As Integer
    Public Property lines As classLines
    Public Property level As Integer
    Public Property hasAlert As Boolean
    ''' <summary>
    ''' Left margin of the header text in twips, before the level indents.
    ''' </summary>
    Public Property margin As Integer
    ''' <summary>
    ''' Weight of the row in the formula being edited: an enumEditWeight value.
    ''' </summary>
    Public Property weight As Integer

    ''' <summary>
    ''' Writing the field raises no notification.
    ''' </summary>
    Public _calculation As String
    Public Property calculation As String
        Get
            Return _calculation
        End Get
        Set(value As String)
            _calculation = value
            notifyPropertyChanged("calculation")
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal worksheet As classWorksheet, ByVal lines As classLines, ByVal rowIndex As Integer, ByVal cellPadding As CellPadding, ByVal header As String, ByVal definition As String, ByVal cultureInfo As CultureInfo,
                   ByVal decimals As Double, ByVal level As Integer, ByVal isLocked As Boolean, ByVal hasAlert As Boolean, ByVal hideZero As moduleWbGeneral.enumWsHideZero, ByVal wsFont As classWsFont,
                   ByVal wsValueType As enumWsValueType, ByVal margin As Integer, ByVal headerIndentInTwips As Integer, ByVal valueIndentInTwips As Integer, ByVal headerAlignment As enumAlignment,
                   ByVal valueAlignment As enumAlignment, ByVal forecolor As Color, ByVal backcolor As Color, ByVal calculation As String, ByVal wsFormatSettings As enumWsFormatSettings)
        Me.worksheet = worksheet
        Me.lines = lines
        Me.rowIndex = rowIndex
        Me.cellPadding = cellPadding
        Me.header = header
        Me.definition = definition
        Me.cultureInfo = cultureInfo
        Me.decimals = decimals
        Me.level = level
        Me.isLocked = isLocked
        Me.hasAlert = hasAlert
        Me.hideZero = hideZero
        Me.wsFont = wsFont
        Me.wsValueType = wsValueType
        Me.margin = margin
        Me.headerIndentInTwips = headerIndentInTwips
        Me.valueIndentInTwips = valueIndentInTwips
        Me.headerAlignment = headerAlignment
        Me.valueAlignment = valueAlignment
        Me.forecolor = forecolor
        Me.backcolor = backcolor
        Me._calculation = calculation
        Me.wsFormatSettings = wsFormatSettings
    End Sub

#Region "calculation"
    Public Overrides ReadOnly Property isCalculated As Boolean
        Get
            Return Not String.IsNullOrEmpty(_calculation)
        End Get
    End Property

    ''' <summary>
    ''' The R1C1 formula of the sheet row, e.g. "+R3C-R5C".
    ''' </summary>
    Public Property formula As String
        Get
            Return worksheet.ws.Rows(rowIndex).Formula
        End Get
        Set(value As String)
            worksheet.ws.Rows(rowIndex).Formula = value
        End Set
    End Property

    ''' <summary>
    ''' The object calculations refer to this row by; rows sharing it share one formula. Its
    ''' ToString is the name used in the calculation text.
    ''' </summary>
    Public Overridable ReadOnly Property formulaObject As Object
        Get
            Return Me
        End Get
    End Property

    Public Overridable ReadOnly Property isNumeric As Boolean
        Get
            Return (wsValueType And enumWsValueType.numeric) <> 0
        End Get
    End Property

    ''' <summary>
    ''' A numeric row other than the result row itself can be a term of its calculation.
    ''' </summary>
    Public Overridable Function canBeAnArgument(ByVal resultWsRow As classWsRow) As Boolean
        Return isNumeric AndAlso Not Object.Equals(formulaObject, resultWsRow.formulaObject)
    End Function
#End Region

#Region "header"
    Public ReadOnly Property isInvisible As Boolean
        Get
            Return Not worksheet.ws.Rows(rowIndex).Visible
        End Get
    End Property

    Public ReadOnly Property headerTextFlags As TextFormatFlags
        Get
            Return getTextFormatFlagsFromAlignment(headerAlignment)
        End Get
    End Property

    ''' <summary>
    ''' Rows are indented by margin plus one header indent per level.
    ''' </summary>
    Protected Overrides Function getHeaderIndent(ByVal zoomFactor As Single) As Integer
        Return CInt(twipsToPixels(margin + level * headerIndentInTwips) * zoomFactor)
    End Function

    Protected Overrides ReadOnly Property maximumHeaderWidthInTwips As Integer
        Get
            Return WS_MAXIMUM_ROW_HEADER_COLUMN_WIDTH_IN_TWIPS
        End Get
    End Property

    ''' <summary>
    ''' Wraps header into paragraphLines within the padded cell r and returns the text block,
    ''' placed by headerAlignment. zoomFactor -1 is the worksheet zoom.
    ''' </summary>
    Public Function parseHeader(ByVal g As Graphics, ByVal paragraphLines As classParagraphLines, ByVal r As Rectangle, ByVal header As String, ByVal lines As classLines, ByVal zoomFactor As Single) As Rectangle
        If zoomFactor = -1 Then zoomFactor = worksheet.zoomFactor
        Dim padding As CellPadding = zoomCellPadding(cellPadding, zoomFactor)
        Dim rText As New Rectangle(r.Left + padding.Left, r.Top + padding.Top, r.Width - padding.Horizontal, r.Height - padding.Vertical)
        paragraphLines.parse(g, wsFont.getFont(, zoomFactor), header, getHeaderIndent(zoomFactor), rText.Width)
        Dim rResult As New Rectangle(Nothing, paragraphLines.size)
        placeRectInRect(rResult, rText, headerAlignment, True, True)
        Return rResult
    End Function
#End Region

#Region "sizes"
    Protected Overrides Sub refreshSizes()
        refreshSizesFrom(worksheet.ws.ColumnCount, Function(columnIndex) worksheet.getValue(rowIndex, columnIndex, False))
    End Sub

    ''' <summary>
    ''' The row height fits the header and the values with their lines, never below the minimum
    ''' row height.
    ''' </summary>
    Protected Overrides Sub setPreferredSize(ByVal force As Boolean)
        Dim zoom As Single = worksheet.zoomFactor
        Dim padding As CellPadding = zoomCellPadding(cellPadding, zoom)
        Dim lineCount As Integer = 0
        If Not IsNothing(lines) Then lineCount = lines.overlineCount + lines.underlineCount
        Dim valueHeight As Integer = sizes.bodySize.Height + lineCount * worksheet.zoomLinePenWidth * 2 + padding.Vertical
        Dim headerHeight As Integer
        Using g As Graphics = worksheet.ws.FpSpread.CreateGraphics
            Dim headerSize As Size = getHeaderPreferredSize(g, , CInt(worksheet.ws.RowHeader.Columns(0).Width * zoom))
            headerHeight = headerSize.Height + padding.Vertical
        End Using
        Dim height As Integer = Math.Max(twipsToPixels(WS_MINIMUM_ROW_HEIGHT_IN_TWIPS), CInt(Math.Max(valueHeight, headerHeight) / zoom))
        Dim row As Row = worksheet.ws.Rows(rowIndex)
        If force OrElse height > row.Height Then row.Height = height
    End Sub
#End Region

#Region "xml"
    Public Overrides Sub setXAttributes(ByRef xe As XElement)
        MyBase.setXAttributes(xe)
        xmlSetAttributeInteger(xe, applicationNamespace + "level", level)
        xmlSetAttributeBoolean(xe, applicationNamespace + "hasAlert", hasAlert)
        xmlSetAttributeInteger(xe, applicationNamespace + "margin", margin)
        xmlSetAttributeString(xe, applicationNamespace + "calculation", _calculation, "")
    End Sub

    Public Overrides Sub getXAttributes(ByRef xe As XElement)
        MyBase.getXAttributes(xe)
        level = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "level"), 0)
        hasAlert = xmlGetAttributeBoolean(xe.Attribute(applicationNamespace + "hasAlert"), False)
        margin = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "margin"), 0)
        _calculation = xmlGetAttributeString(xe.Attribute(applicationNamespace + "calculation"), Nothing)
    End Sub
#End Region

End Class
