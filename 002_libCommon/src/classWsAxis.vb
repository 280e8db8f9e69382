Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports FarPoint.Win.Spread

''' <summary>
''' What rows and columns of a worksheet have in common: the header, the value settings (type,
''' culture, decimals, format, alignment, colours, font, padding) and the measured sizes of the
''' parts its values are painted in.
''' </summary>
Public MustInherit Class classWsAxis
    Implements INotifyPropertyChanged

#Region "classSizes, classTabs"
    ''' <summary>
    ''' A value split into the parts it is painted in: left sign, left negative sign, body, right
    ''' negative sign and right sign. The sizes are the largest met on the axis, so the parts of
    ''' all its values line up; the texts belong to one value (setValues).
    ''' </summary>
    Public Class classSizes
        Public valueCellPadding As CellPadding
        Public leftSignSize As Size
        Public leftNegativeSignSize As Size
        Public bodySize As Size
        Public rightNegativeSignSize As Size
        Public rightSignSize As Size

        Public font As Font
        Public body As String
        Public leftSign As String
        Public rightSign As String
        Public leftNegativeSign As String
        Public rightNegativeSign As String
        Public isNegative As Boolean
        Public isSignVisible As Boolean
        Public areLinesVisible As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A copy of the measured sizes only.
        ''' </summary>
        Public Function copy() As classSizes
            Return New classSizes With {.valueCellPadding = valueCellPadding,
                                        .leftSignSize = leftSignSize,
                                        .leftNegativeSignSize = leftNegativeSignSize,
                                        .bodySize = bodySize,
                                        .rightNegativeSignSize = rightNegativeSignSize,
                                        .rightSignSize = rightSignSize}
        End Function

        ''' <summary>
        ''' Sum of the part widths.
        ''' </summary>
        Public ReadOnly Property width As Integer
            Get
                Return leftSignSize.Width + leftNegativeSignSize.Width + bodySize.Width + rightNegativeSignSize.Width + rightSignSize.Width
            End Get
        End Property

        ''' <summary>
        ''' Fills the texts of value as wsAxis formats it at zoomFactor (-1 is the worksheet zoom)
        ''' and widens each part size to at least the size of its text. Only the sign on the side
        ''' the culture puts it gets a size.
        ''' </summary>
        Public Shared Sub setValues(ByVal sizes As classSizes, ByVal wsAxis As classWsAxis, ByVal value As Object, ByVal zoomFactor As Single)
            If zoomFactor = -1 Then zoomFactor = wsAxis.worksheet.zoomFactor
            Dim settings As enumWsFormatSettings = wsAxis.getWsFormatSettings(value)
            Dim isError As Boolean = wsValueIsError(value)
            Dim number As Decimal
            sizes.isNegative = Not isError AndAlso Not IsNothing(value) AndAlso Decimal.TryParse(value.ToString, number) AndAlso number < 0

            sizes.font = wsAxis.wsFont.getFont(, zoomFactor)
            sizes.body = wsAxis.format(value, True, True)
            Dim signAlignment = setSigns(sizes.leftSign, sizes.rightSign, sizes.isNegative, wsAxis.cultureInfo, wsAxis.wsValueType)
            If (wsAxis.wsValueType And (enumWsValueType.currency Or enumWsValueType.percent)) = 0 Then
                sizes.leftSign = Nothing
                sizes.rightSign = Nothing
            End If
            setNegativeSigns(sizes.leftNegativeSign, sizes.rightNegativeSign, wsAxis.cultureInfo, wsAxis.wsValueType)

            Dim hideSignMask As enumWsFormatSettings = enumWsFormatSettings.hideSign
            If wsValueIsNil(value) Then
                hideSignMask = hideSignMask Or enumWsFormatSettings.hideNilSign
            ElseIf isError Then
                hideSignMask = hideSignMask Or enumWsFormatSettings.hideErrorSign
            ElseIf IsNothing(value) Then
                hideSignMask = hideSignMask Or enumWsFormatSettings.hideNullSign
            ElseIf number = 0 Then
                hideSignMask = hideSignMask Or enumWsFormatSettings.hideZeroSign
            End If
            sizes.isSignVisible = (settings And hideSignMask) = 0

            Dim hideLinesMask As enumWsFormatSettings = enumWsFormatSettings.hideLines
            If wsValueIsNil(value) Then hideLinesMask = hideLinesMask Or enumWsFormatSettings.hideNilLines
            If IsNothing(value) Then hideLinesMask = hideLinesMask Or enumWsFormatSettings.hideNullLines
            Dim wsRow = TryCast(wsAxis, classWsRow)
            sizes.areLinesVisible = (settings And hideLinesMask) = 0 AndAlso (IsNothing(wsRow) OrElse IsNothing(wsRow.lines) OrElse wsRow.lines.areVisible)

            If signAlignment = enumAlignment.HAlignLeft Then
                sizes.leftSignSize = sizeMax(sizes.leftSignSize, measure(sizes.leftSign, sizes.font))
            Else
                sizes.rightSignSize = sizeMax(sizes.rightSignSize, measure(sizes.rightSign, sizes.font))
            End If
            If sizes.isNegative Then
                sizes.leftNegativeSignSize = sizeMax(sizes.leftNegativeSignSize, measure(sizes.leftNegativeSign, sizes.font))
                sizes.rightNegativeSignSize = sizeMax(sizes.rightNegativeSignSize, measure(sizes.rightNegativeSign, sizes.font))
            End If
            ' An empty body still takes one line of height.
            sizes.bodySize = sizeMax(sizes.bodySize, If(String.IsNullOrEmpty(sizes.body), New Size(0, measure("(", sizes.font).Height), measure(sizes.body, sizes.font)))
            If IsNothing(sizes.valueCellPadding) Then sizes.valueCellPadding = wsAxis.getZoomCellPadding(False, enumAlignment.DontAlign, Nothing, zoomFactor)
        End Sub

        Private Shared Function measure(ByVal text As String, ByVal font As Font) As Size
            If String.IsNullOrEmpty(text) Then Return Size.Empty
            Return TextRenderer.MeasureText(text, font, Size.Empty, TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding)
        End Function

        ''' <summary>
        ''' The tabs of a cell, from its column's sizes, its size at the worksheet zoom, its row's
        ''' lines and, with a warning, the alert image.
        ''' </summary>
        Public Shared Function getTabs(ByVal wsCell As classWsCell) As classTabs
            Dim worksheet As classWorksheet = wsCell.worksheet
            Dim zoom As Single = worksheet.zoomFactor
            Dim cellSize As New Size(CInt(worksheet.ws.Columns(wsCell.columnIndex).Width * zoom),
                                     CInt(worksheet.ws.Rows(wsCell.rowIndex).Height * zoom))
            Dim sizes As classSizes = wsCell.getSizes
            Dim wsAxis As classWsAxis = wsCell.dominantWsAxis
            Dim wsRow As classWsRow = wsCell.wsRow
            Dim alertSize As Size = Size.Empty
            If wsCell.hasWarning AndAlso Not IsNothing(worksheet.iAlert) Then alertSize = worksheet.iAlert.Size
            Return classTabs.getTabs(cellSize,
                                     sizes,
                                     wsAxis.getZoomCellPadding(False, wsAxis.valueAlignment, Nothing, zoom),
                                     If(IsNothing(wsRow), Nothing, wsRow.lines),
                                     worksheet.zoomLinePenWidth,
                                     wsAxis.valueAlignment,
                                     alertSize)
        End Function
    End Class

    ''' <summary>
    ''' Where the parts of a value are painted in a cell. The horizontal tabs are distances from
    ''' the cell's right edge to the left edge of a part; valueTab, overLinesTab and underlinesTab
    ''' are distances from the cell's top to the text, the first overline and the first underline.
    ''' </summary>
    Public Class classTabs
        Public alertTab As Integer
        Public leftSignTab As Integer
        Public leftNegativeSignTab As Integer
        Public bodyTab As Integer
        Public rightNegativeSignTab As Integer
        Public rightSignTab As Integer
        Public valueTab As Integer
        Public overLinesTab As Integer
        Public underlinesTab As Integer

        ''' <summary>
        ''' The alert and the parts form one block, placed in the padded cell by alignment (right
        ''' and bottom by default). Each line takes twice the pen width; lines may be Nothing.
        ''' </summary>
        Public Shared Function getTabs(ByVal cellSize As Size, ByVal sizes As classSizes, ByVal cellPadding As CellPadding, ByVal lines As classLines, ByVal linePenWidth As Integer, ByVal alignment As enumAlignment, Optional ByVal alertSize As Size = Nothing) As classTabs
            Dim tabs As New classTabs
            Dim blockWidth As Integer = alertSize.Width + sizes.width
            Dim right As Integer
            Select Case alignment And enumAlignment.HAlign
                Case enumAlignment.HAlignLeft, enumAlignment.HAlignLeftCenter
                    right = cellSize.Width - cellPadding.Left - blockWidth
                Case enumAlignment.HAlignCenter
                    right = CInt((cellSize.Width - blockWidth) / 2)
                Case Else
                    right = cellPadding.Right
            End Select
            tabs.rightSignTab = right + sizes.rightSignSize.Width
            tabs.rightNegativeSignTab = tabs.rightSignTab + sizes.rightNegativeSignSize.Width
            tabs.bodyTab = tabs.rightNegativeSignTab + sizes.bodySize.Width
            tabs.leftNegativeSignTab = tabs.bodyTab + sizes.leftNegativeSignSize.Width
            tabs.leftSignTab = tabs.leftNegativeSignTab + sizes.leftSignSize.Width
            tabs.alertTab = tabs.leftSignTab + alertSize.Width

            Dim overHeight As Integer = 0
            Dim underHeight As Integer = 0
            If Not IsNothing(lines) Then
                overHeight = lines.overlineCount * linePenWidth * 2
                underHeight = lines.underlineCount * linePenWidth * 2
            End If
            Dim textHeight As Integer = Math.Max(sizes.bodySize.Height, alertSize.Height)
            Dim blockHeight As Integer = overHeight + textHeight + underHeight
            Select Case alignment And enumAlignment.VAlign
                Case enumAlignment.VAlignTop
                    tabs.overLinesTab = cellPadding.Top
                Case enumAlignment.VAlignMiddle
                    tabs.overLinesTab = CInt((cellSize.Height - blockHeight) / 2)
                Case Else
                    tabs.overLinesTab = cellSize.Height - cellPadding.Bottom - blockHeight
            End Select
            tabs.valueTab = tabs.overLinesTab + overHeight
            tabs.underlinesTab = tabs.valueTab + sizes.bodySize.Height
            Return tabs
        End Function
    End Class
#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub notifyPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#Region "properties"
    Public Property worksheet As classWorksheet

    Private _header As String
    Public Overridable Property header As String
        Get
            Return _header
        End Get
        Set(value As String)
            _header = value
            notifyPropertyChanged("header")
        End Set
    End Property

    Private _definition As String
    Public Overridable Property definition As String
        Get
            Return _definition
        End Get
        Set(value As String)
            _definition = value
            notifyPropertyChanged("definition")
        End Set
    End Property

    Private _cultureInfo As CultureInfo
    ''' <summary>
    ''' Nothing reads as the current culture.
    ''' </summary>
    Public Property cultureInfo As CultureInfo
        Get
            If IsNothing(_cultureInfo) Then Return CultureInfo.CurrentCulture
            Return _cultureInfo
        End Get
        Set(value As CultureInfo)
            _cultureInfo = value
            notifyPropertyChanged("cultureInfo")
        End Set
    End Property

    ''' <summary>
    ''' XBRL decimals: 2 is cents, -3 thousands, Double.PositiveInfinity exact. Writing the field
    ''' raises no notification.
    ''' </summary>
    Public _decimals As Double
    Public Property decimals As Double
        Get
            Return _decimals
        End Get
        Set(value As Double)
            _decimals = value
            notifyPropertyChanged("decimals")
        End Set
    End Property

    Private _wsValueType As enumWsValueType
    Public Overridable Property wsValueType As enumWsValueType
        Get
            Return _wsValueType
        End Get
        Set(value As enumWsValueType)
            _wsValueType = value
            notifyPropertyChanged("wsValueType")
        End Set
    End Property

    Private _wsFormatSettings As enumWsFormatSettings
    Public Property wsFormatSettings As enumWsFormatSettings
        Get
            Return _wsFormatSettings
        End Get
        Set(value As enumWsFormatSettings)
            _wsFormatSettings = value
            notifyPropertyChanged("wsFormatSettings")
        End Set
    End Property

    Private _hideZero As moduleWbGeneral.enumWsHideZero
    ''' <summary>
    ''' Which parts of a zero value are hidden: value, sign and/or lines.
    ''' </summary>
    Public Property hideZero As moduleWbGeneral.enumWsHideZero
        Get
            Return _hideZero
        End Get
        Set(value As moduleWbGeneral.enumWsHideZero)
            _hideZero = value
            notifyPropertyChanged("hideZero")
        End Set
    End Property

    Private _wsFont As classWsFont
    Public Property wsFont As classWsFont
        Get
            If IsNothing(_wsFont) Then _wsFont = New classWsFont(Me)
            Return _wsFont
        End Get
        Set(value As classWsFont)
            _wsFont = value
            If Not IsNothing(_wsFont) Then _wsFont.wsAxis = Me
            notifyPropertyChanged("wsFont")
        End Set
    End Property

    Private _headerAlignment As enumAlignment = enumAlignment.bottomLeft
    Public Property headerAlignment As enumAlignment
        Get
            Return _headerAlignment
        End Get
        Set(value As enumAlignment)
            _headerAlignment = value
            notifyPropertyChanged("headerAlignment")
        End Set
    End Property

    Private _valueAlignment As enumAlignment = enumAlignment.bottomRight
    Public Property valueAlignment As enumAlignment
        Get
            Return _valueAlignment
        End Get
        Set(value As enumAlignment)
            _valueAlignment = value
            notifyPropertyChanged("valueAlignment")
        End Set
    End Property

    ''' <summary>
    ''' Color.Empty means the sheet's colour.
    ''' </summary>
    Public Property forecolor As Color
    Public Property backcolor As Color

    Private _cellPadding As CellPadding
    ''' <summary>
    ''' Padding of the header and the values in pixels at zoom 1; Nothing reads as the default
    ''' value cell padding.
    ''' </summary>
    Public Property cellPadding As CellPadding
        Get
            If IsNothing(_cellPadding) Then _cellPadding = twipsToPixels(defaultValueCellPaddingInTwips)
            Return _cellPadding
        End Get
        Set(value As CellPadding)
            _cellPadding = value
            notifyPropertyChanged("cellPadding")
        End Set
    End Property

    ''' <summary>
    ''' Indents of the header text and of the values, in twips.
    ''' </summary>
    Public Property headerIndentInTwips As Integer
    Public Property valueIndentInTwips As Integer

    Private _isLocked As Boolean
    Public Overridable Property isLocked As Boolean
        Get
            Return _isLocked
        End Get
        Set(value As Boolean)
            _isLocked = value
            notifyPropertyChanged("isLocked")
        End Set
    End Property

    ''' <summary>
    ''' True when the axis' values come from a formula.
    ''' </summary>
    Public Overridable ReadOnly Property isCalculated As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The part sizes measured by measure or optimize.
    ''' </summary>
    Public Property sizes As New classSizes
#End Region

#Region "format"
    ''' <summary>
    ''' The format settings for value: hideZero adds its bits for a zero value.
    ''' </summary>
    Friend Function getWsFormatSettings(ByVal value As Object) As enumWsFormatSettings
        Dim settings As enumWsFormatSettings = wsFormatSettings
        Dim number As Decimal
        If Not IsNothing(value) AndAlso Not wsValueIsError(value) AndAlso Decimal.TryParse(value.ToString, number) AndAlso number = 0 Then
            If (hideZero And moduleWbGeneral.enumWsHideZero.value) <> 0 Then settings = settings Or enumWsFormatSettings.hideZeroValue
            If (hideZero And moduleWbGeneral.enumWsHideZero.sign) <> 0 Then settings = settings Or enumWsFormatSettings.hideZeroSign
            If (hideZero And moduleWbGeneral.enumWsHideZero.lines) <> 0 Then settings = settings Or enumWsFormatSettings.hideLines
        End If
        Return settings
    End Function

    ''' <summary>
    ''' value as text. bodyOnly gives the unsigned number without currency or percent sign, as it
    ''' is painted between the signs. Without useDecimals all decimals are shown.
    ''' </summary>
    Public Function format(ByVal value As Object, Optional ByVal bodyOnly As Boolean = False, Optional ByVal useDecimals As Boolean = False) As String
        Dim formatDecimals As Double = If(useDecimals, decimals, Double.PositiveInfinity)
        Dim settings As enumWsFormatSettings = getWsFormatSettings(value)
        If bodyOnly Then settings = settings Or enumWsFormatSettings.hideSign
        Return formatWsValue(value, wsValueType, cultureInfo, formatDecimals, bodyOnly, False, settings, False)
    End Function
#End Region

#Region "sizes"
    ''' <summary>
    ''' The cell padding at zoomFactor (-1 is the worksheet zoom), with the header or value indent
    ''' added on the side given by alignment (DontAlign adds none).
    ''' </summary>
    Public Function getZoomCellPadding(ByVal isHeader As Boolean, ByVal alignment As enumAlignment, ByVal cellPadding As CellPadding, ByVal zoomFactor As Single) As CellPadding
        If zoomFactor = -1 Then zoomFactor = worksheet.zoomFactor
        If IsNothing(cellPadding) Then cellPadding = Me.cellPadding
        Dim indent As Integer = twipsToPixels(If(isHeader, headerIndentInTwips, valueIndentInTwips))
        Dim padding As New CellPadding(cellPadding.Left, cellPadding.Top, cellPadding.Right, cellPadding.Bottom)
        Select Case alignment And enumAlignment.HAlign
            Case enumAlignment.HAlignLeft, enumAlignment.HAlignLeftCenter
                padding = New CellPadding(padding.Left + indent, padding.Top, padding.Right, padding.Bottom)
            Case enumAlignment.HAlignRight, enumAlignment.HAlignRightCenter
                padding = New CellPadding(padding.Left, padding.Top, padding.Right + indent, padding.Bottom)
        End Select
        Return zoomCellPadding(padding, zoomFactor)
    End Function

    ''' <summary>
    ''' First-line indent of the header text in pixels at zoomFactor.
    ''' </summary>
    Protected Overridable Function getHeaderIndent(ByVal zoomFactor As Single) As Integer
        Return CInt(twipsToPixels(headerIndentInTwips) * zoomFactor)
    End Function

    ''' <summary>
    ''' Widest header the axis may ask for, in twips at zoom 1.
    ''' </summary>
    Protected MustOverride ReadOnly Property maximumHeaderWidthInTwips As Integer

    ''' <summary>
    ''' Size of the wrapped header text at the worksheet zoom, without padding. font Nothing is the
    ''' axis font; maxWidth -1 is the widest header the axis allows.
    ''' </summary>
    Public Function getHeaderPreferredSize(ByVal g As Graphics, Optional ByVal font As Font = Nothing, Optional ByVal maxWidth As Integer = -1) As Size
        Dim zoom As Single = worksheet.zoomFactor
        If IsNothing(font) Then font = wsFont.getFont(, zoom)
        If maxWidth = -1 Then maxWidth = CInt(twipsToPixels(maximumHeaderWidthInTwips) * zoom)
        maxWidth -= zoomCellPadding(cellPadding, zoom).Horizontal
        Dim paragraphLines As New classParagraphLines
        Return paragraphLines.parse(g, font, header, getHeaderIndent(zoom), maxWidth)
    End Function

    ''' <summary>
    ''' Measures the values of the axis into sizes (at the worksheet zoom). With force the sheet
    ''' row or column is also set to its preferred size.
    ''' </summary>
    Public Sub measure(ByVal force As Boolean)
        refreshSizes()
        If force Then setPreferredSize(True)
    End Sub

    ''' <summary>
    ''' Measures and fits the row or column: with force to its preferred size, otherwise it only
    ''' grows.
    ''' </summary>
    Public Sub optimize(ByVal force As Boolean)
        refreshSizes()
        setPreferredSize(force)
    End Sub

    ''' <summary>
    ''' Measures every value of the axis; the values are those of cells (index) on the other axis.
    ''' </summary>
    Protected Sub refreshSizesFrom(ByVal cellCount As Integer, ByVal getCell As Func(Of Integer, classWsCell))
        Dim newSizes As New classSizes
        hasWarnings = False
        For index As Integer = 0 To cellCount - 1
            Dim wsCell As classWsCell = getCell(index)
            hasWarnings = hasWarnings OrElse wsCell.hasWarning
            Dim wsAxis As classWsAxis = wsCell.dominantWsAxis
            If IsNothing(wsAxis) Then wsAxis = Me
            classSizes.setValues(newSizes, wsAxis, wsCell.cellValue, -1)
        Next
        newSizes.valueCellPadding = getZoomCellPadding(False, valueAlignment, Nothing, -1)
        sizes = newSizes
    End Sub

    ''' <summary>
    ''' True when a cell met by the last measure has a warning.
    ''' </summary>
    Protected hasWarnings As Boolean

    Protected MustOverride Sub refreshSizes()
    Protected MustOverride Sub setPreferredSize(ByVal force As Boolean)
#End Region

#Region "xml"
    ''' <summary>
    ''' Writes the axis settings as attributes of xe. getXAttributes reads them back.
    ''' </summary>
    Public Overridable Sub setXAttributes(ByRef xe As XElement)
        xmlSetAttributeString(xe, applicationNamespace + "header", _header, "")
        xmlSetAttributeString(xe, applicationNamespace + "definition", _definition, "")
        xmlSetAttributeCultureInfo(xe, applicationNamespace + "cultureInfo", _cultureInfo)
        xmlSetAttributeDecimals(xe, applicationNamespace + "decimals", _decimals)
        xmlSetAttributeEnum(xe, applicationNamespace + "wsValueType", _wsValueType)
        xmlSetAttributeEnum(xe, applicationNamespace + "wsFormatSettings", _wsFormatSettings)
        xmlSetAttributeEnum(xe, applicationNamespace + "hideZero", _hideZero)
        xmlSetAttributeWsFont(xe, applicationNamespace + "wsFont", _wsFont)
        xmlSetAttributeAlignment(xe, applicationNamespace + "headerAlignment", headerAlignment)
        xmlSetAttributeAlignment(xe, applicationNamespace + "valueAlignment", valueAlignment)
        xmlSetAttributeColor(xe, applicationNamespace + "forecolor", forecolor)
        xmlSetAttributeColor(xe, applicationNamespace + "backcolor", backcolor)
        xmlSetAttributeCellPadding(xe, applicationNamespace + "cellPadding", _cellPadding)
        xmlSetAttributeInteger(xe, applicationNamespace + "headerIndentInTwips", headerIndentInTwips)
        xmlSetAttributeInteger(xe, applicationNamespace + "valueIndentInTwips", valueIndentInTwips)
        xmlSetAttributeBoolean(xe, applicationNamespace + "isLocked", _isLocked)
    End Sub

    ''' <summary>
    ''' Reads the settings written by setXAttributes into the fields, without notifications.
    ''' </summary>
    Public Overridable Sub getXAttributes(ByRef xe As XElement)
        _header = xmlGetAttributeString(xe.Attribute(applicationNamespace + "header"), Nothing)
        _definition = xmlGetAttributeString(xe.Attribute(applicationNamespace + "definition"), Nothing)
        _cultureInfo = xmlGetAttributeCultureInfo(xe.Attribute(applicationNamespace + "cultureInfo"), Nothing)
        _decimals = xmlGetAttributeDecimals(xe.Attribute(applicationNamespace + "decimals"), 0)
        _wsValueType = xmlGetAttributeEnum(xe.Attribute(applicationNamespace + "wsValueType"), enumWsValueType.blank)
        _wsFormatSettings = xmlGetAttributeEnum(xe.Attribute(applicationNamespace + "wsFormatSettings"), enumWsFormatSettings.none)
        _hideZero = xmlGetAttributeEnum(xe.Attribute(applicationNamespace + "hideZero"), moduleWbGeneral.enumWsHideZero.none)
        _wsFont = xmlGetAttributeWsFont(Me, xe.Attribute(applicationNamespace + "wsFont"), Nothing)
        _headerAlignment = xmlGetAttributeAlignment(xe.Attribute(applicationNamespace + "headerAlignment"), enumAlignment.bottomLeft)
        _valueAlignment = xmlGetAttributeAlignment(xe.Attribute(applicationNamespace + "valueAlignment"), enumAlignment.bottomRight)
        forecolor = xmlGetAttributeColor(xe.Attribute(applicationNamespace + "forecolor"), Color.Empty)
        backcolor = xmlGetAttributeColor(xe.Attribute(applicationNamespace + "backcolor"), Color.Empty)
        _cellPadding = xmlGetAttributeCellPadding(xe.Attribute(applicationNamespace + "cellPadding"), Nothing)
        headerIndentInTwips = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "headerIndentInTwips"), 0)
        valueIndentInTwips = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "valueIndentInTwips"), 0)
        _isLocked = xmlGetAttributeBoolean(xe.Attribute(applicationNamespace + "isLocked"), False)
    End Sub
#End Region

    Public Overridable Function getTooltip() As String
        Return header
    End Function

    Public Overrides Function ToString() As String
        Return header
    End Function

End Class
