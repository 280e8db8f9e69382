' A worksheet cell holding one fact, whose row is a line item and whose column is a period. Its
' tooltip combines the line item, the period, the value with its decimals, and small image markers
' for locking, balance side and calculation state.
Imports System.Windows.Forms
Imports clXBRL
Imports clXBRL.classXbrl.enumVersion
Imports getCommonCs = libCommon.moduleCommon
Imports libCommon.classWsModel
Imports libCommon

<Serializable>
Public Class classWsFact : Inherits classWsCell
  Public Sub New(worksheet As classWorksheet, rowIndex As Integer, columnIndex As Integer, refreshValue As Boolean, Optional ByVal hasWarning As Boolean = False, Optional ByVal isForced As Boolean = False)
    ' The base constructor takes the flags in a different order from this one, with refreshValue
    ' last.
    MyBase.New(worksheet, rowIndex, columnIndex, hasWarning, isForced, refreshValue)
  End Sub

#Region "Properties"
  Public ReadOnly Property lineItem As classLineItem
    Get
      Return MyBase.wsRow
    End Get
  End Property
  Public ReadOnly Property wsEra As classEras.classWsEra
    Get
      Return MyBase.wsColumn
    End Get
  End Property
#End Region

#Region "TooltipFunctions"
  Public Overrides Function getToolTip() As String
    Dim imgsFirst As String = ""
    Dim imgsSecond As String = ""
    Dim rowHeader As classLineItem = lineItem
    Dim decimals As String = classDecimals.ToString(rowHeader.decimals)

    Dim toolTip As String = tooltips.getToolTipText(
                               ("Line Item:", rowHeader.header),
                               ("Period:", wsEra.header.Replace(vbCrLf, " "))
                               )

    Dim toolTipValue As (header As String, value As String)() = Nothing

    ' The value and decimals rows appear only when the cell holds a value.
    If Not IsNothing(cellValue) Then
      ' Infinite decimals shows the value unrounded, with its sign hidden.
      toolTipValue = {("Value:", formatWsValue(cellValue, rowHeader.wsValueType, rowHeader.cultureInfo, decimals:=Double.PositiveInfinity, wsFormatSettings:=enumWsFormatSettings.hideSign)),
                      ("Decimals", decimals)}
    End If

      If isLocked Then
        imgsFirst &= "<img src='res://locked'>"
        If tooltips.showImageDescriptions Then imgsFirst &= "locked"
        imgsFirst &= " "
      End If

      If rowHeader.concept.balance = enumConceptBalance.debit Then
        addString(imgsFirst, "<img src='res://debit'>")
        If tooltips.showImageDescriptions Then addString(imgsFirst, "debit")
        imgsFirst &= " "
      ElseIf rowHeader.concept.balance = enumConceptBalance.credit Then
        addString(imgsFirst, "<img src='res://credit'>")
        If tooltips.showImageDescriptions Then addString(imgsFirst, "credit")
        imgsFirst &= " "
      End If
      ' Calculated rows show the forced image when the cell's value is forced, and the calculated
      ' image otherwise.
      If rowHeader.isCalculated Then
        If isForced Then
          addString(imgsFirst, "<img src='res://forced'>")
          If tooltips.showImageDescriptions Then addString(imgsFirst, "forced")
          imgsFirst &= " "
        Else
          addString(imgsFirst, "<img src='res://calculated'>")
          If tooltips.showImageDescriptions Then addString(imgsFirst, "calculated")
          imgsFirst &= " "
        End If
      End If

      ' imgsSecond is never filled here, so only the first image group carries markers.
      Return tooltips.getToolTipText(toolTip, rowHeader.definition, toolTipValue, imgsFirst, imagesSecond:=imgsSecond)
  End Function
#End Region

End Class
