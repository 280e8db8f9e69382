' Converts between three forms of a line item's sum: XBRL calculation arcs, a text calculation
' such as "+{A}-{B}", and worksheet formulas with R1C1 row references. parseXbrl writes one
' calculation string onto each line item whose concept is the source of calculation arcs.
' getConceptWeights and getFormula read that string back, resolving each name to a concept, and
' getFormula also resolves it to the concept's first line item row. getCalculation goes the other
' way, parsing a worksheet formula with the calc engine and mapping each referenced row back to
' its line item's concept.
Imports System.Windows.Forms
Imports System.Collections.Concurrent
Imports clXBRL
Imports clXBRL.classXbrl.enumVersion
Imports clXBRL.classXbrlLinkbase
Imports clXBRL.classXbrlLinkbase.enumLinkbaseRoleTypes
Imports clXBRL.classXbrlLinkbase.classXbrlLink
Imports getCommonCs = libCommon.moduleCommon
Imports libCommon.classWsModel
Imports libCommon
Imports FarPoint.CalcEngine

Public Class classFormulas
  Shared Function calculationEquals(calculation0, calculation1) As Boolean

  End Function

  Shared Sub parseXbrl(
    statement As classStatements.classStatement,
    xbrl As classXbrl,
    calLink As classXbrlLink
    )

    Dim calculation As String = Nothing
    Dim dicCalculationByXbrlName As New Dictionary(Of classXbrlName, String)
    If Not IsNothing(calLink) Then
      ' Each entry pairs a source href with its outgoing arcs, giving one calculation string per
      ' source concept.
      For Each arcsByFrom In calLink.getArcsByFrom
        parseXbrlCalculation(dicCalculationByXbrlName, statement, xbrl, calLink, arcsByFrom.Item1, arcsByFrom.Item2)
      Next
      ' Line items with no entry in the dictionary keep their existing calculation.
      For Each rowHeader In statement.lineItems
        If dicCalculationByXbrlName.TryGetValue(rowHeader.concept.xbrlName, calculation) Then
          rowHeader._calculation = calculation
        End If
      Next
    End If
  End Sub
  Private Shared Sub parseXbrlCalculation(
    ByRef dicCalculationByXbrlName As Dictionary(Of classXbrlName, String),
    statement As classStatements.classStatement,
    xbrl As classXbrl,
    calLink As classXbrlLink,
    href As String,
    arcs As List(Of classXbrlLink.classXbrlArc)
    )

    If Not IsNothing(arcs) Then

      Dim name As classXbrlName = Nothing
      Dim calculation As String = ""
      ' Sorting fixes the order of terms in the string, so the same arcs always give the same
      ' text.
      arcs.Sort()
      For Each arc In arcs
        ' Arcs whose target name cannot be resolved are dropped without adding a term.
        If statement.statements.instance.tryGetXbrlName(name, xbrl, calLink, arc.to, True) Then
          ' A weight of 1 gives "+" and -1 gives "-"; any other weight gives "?", which
          ' getConceptWeights reads as weight 0. For example, arcs to A with weight 1 and B with
          ' weight -1 give "+{A}-{B}".
          If arc.weight = 1 Then
            calculation &= "+"
          ElseIf arc.weight = -1 Then
            calculation &= "-"
          Else
            calculation &= "?"
          End If
          calculation &= "{" & name.ToString & "}"
        End If
      Next

      ' The string is stored under the source concept's name, so a later source that resolves to
      ' the same name overwrites it.
      If statement.statements.instance.tryGetXbrlName(name, xbrl, href, True) Then
        dicCalculationByXbrlName(name) = calculation
      Else
        ' When the source cannot be resolved, the built string is discarded, and an attached
        ' debugger stops here.
        If Debugger.IsAttached Then Debugger.Break()
      End If
    End If
  End Sub

  Shared Function getConceptWeightDictionary(statement As classStatements.classStatement, calculation As String) As ConcurrentDictionary(Of classConcepts.classConcept, Integer)
    Dim dic As New ConcurrentDictionary(Of classConcepts.classConcept, Integer)
    For Each tuple In getConceptWeights(statement, calculation)
      ' If a concept appears twice, the last weight wins.
      dic(tuple.Item1) = tuple.Item2
    Next
    Return dic
  End Function
  Shared Function getConceptWeights(statement As classStatements.classStatement, calculation As String) As List(Of Tuple(Of classConcepts.classConcept, Integer))
    Dim conceptWeights As New List(Of Tuple(Of classConcepts.classConcept, Integer))
    If Not String.IsNullOrEmpty(calculation) Then
      ' Splitting on both braces turns "+{A}-{B}" into "+", "A", "-", "B" and a trailing empty
      ' part. Each sign sets the weight for the name after it, and empty parts are skipped.
      Dim stringParts = calculation.Split({"{"c, "}"c})
      Dim weight As Integer = 1
      Dim concept As classConcepts.classConcept = Nothing
      Dim xbrlName As classXbrlName = Nothing
      For Each stringPart In stringParts 'eval every second section as a qname
        If stringPart = "+" Then
          weight = 1
        ElseIf stringPart = "-" Then
          weight = -1
        ElseIf stringPart = "?" Then
          weight = 0
        ElseIf stringPart <> "" Then
          ' A name that does not resolve to a concept adds nothing, and the current weight carries
          ' on to the next name.
          If statement.statements.instance.tryGetXbrlName(xbrlName, stringPart, True, False) AndAlso
              statement.statements.instance.tryGetConcept(concept, xbrlName, False) Then
            conceptWeights.Add(New Tuple(Of classConcepts.classConcept, Integer)(concept, weight))
          End If
        End If
      Next
    End If
    Return conceptWeights
  End Function
  Shared Function getFormula(statement As classStatements.classStatement, calculation As String, Optional dicLineItemsByConcept As ConcurrentDictionary(Of classConcepts.classConcept, List(Of classLineItem)) = Nothing) As String
    ' Callers making many calls can pass a prebuilt dictionary so it is not rebuilt each time.
    If IsNothing(dicLineItemsByConcept) Then dicLineItemsByConcept = statement.getLineItemDictionaryByConcept

    Dim stringParts = calculation.Split({"{"c, "}"c})
    Dim weight As Integer = 1
    Dim concept As classConcepts.classConcept = Nothing
    Dim equals As String = ""
    Dim xbrlName As classXbrlName = Nothing
    Dim wsRows As List(Of classLineItem) = Nothing
    For Each stringPart In stringParts 'eval every second section as a qname
      If stringPart = "+" Then
        weight = 1
      ElseIf stringPart = "-" Then
        weight = -1
      ElseIf stringPart = "?" Then
        weight = 0
      ElseIf stringPart <> "" Then
        ' A concept with no line item in this statement adds no term.
        If statement.statements.instance.tryGetXbrlName(xbrlName, stringPart, True, False) AndAlso
              statement.statements.instance.tryGetConcept(concept, xbrlName, False) AndAlso
              dicLineItemsByConcept.TryGetValue(concept, wsRows) Then
          ' Only the first line item of a concept is referenced, with its zero-based rowIndex made
          ' one-based. For example, A at rowIndex 4 and B at rowIndex 6 turn "+{A}-{B}" into
          ' "+R5C-R7C", which refers to rows in the formula's own column. Weight 0 terms are left
          ' out.
          If weight = 1 Then
            equals &= "+R" & wsRows.First.rowIndex + 1 & "C"
          ElseIf weight = -1 Then
            equals &= "-R" & wsRows.First.rowIndex + 1 & "C"
          End If
        End If
      End If
    Next
    Return equals
  End Function
  ''' <summary>
  ''' Reverse of getFormula. Referenced rows are ordered by index and written as "+{name}" or "-{name}".
  ''' Only weights 1 and -1 give a term.
  ''' </summary>
  Shared Function getCalculation(statement As classStatements.classStatement, formula As String) As String
    Dim dm As classWsDataModel = statement.ws.Models.Data
    Dim calculation = ""
    For Each tuple In parseFormula(dm, formula).OrderBy(Function(x) x.Item1)
      ' The row header cell of each referenced row holds the line item whose concept gives the
      ' name.
      Dim item As classLineItem = CType(statement.ws.RowHeader.Cells(tuple.Item1, 0).Value, classLineItem)
      If tuple.Item2 = 1 Then
        calculation &= "+{" & item.concept.xbrlName.ToString & "}"
      ElseIf tuple.Item2 = -1 Then
        calculation &= "-{" & item.concept.xbrlName.ToString & "}"
      End If
    Next
    Return calculation
  End Function

  Shared Function parseFormula(dm As classWsDataModel, formula As String, Optional rowIndex As Integer = 0, Optional columnIndex As Integer = 0) As List(Of Tuple(Of Integer, Integer))
    ' The formula is parsed relative to the given cell. The walk then starts at weight 1, so a
    ' lone cell reference counts as positive.
    Dim formulaExpression As Expression = dm.ParseFormula(rowIndex, columnIndex, formula)
    Dim dimensions As New List(Of Tuple(Of Integer, Integer))
    If Not IsNothing(formulaExpression) Then parseFormula(dimensions, formulaExpression, 1)
    Return dimensions
  End Function

  ''' <summary>
  ''' Each cell reference found is recorded as a pair of row and sign. Only binary, unary and cell
  ''' nodes add terms; every other node type, parentheses included, contributes nothing. An operator
  ''' other than + or - throws.
  ''' </summary>
  Private Shared Sub parseFormula(ByRef l As List(Of Tuple(Of Integer, Integer)), formulaExpression As Expression, Optional weight As Integer = 0)
    Select Case formulaExpression.GetType
      Case GetType(BinaryOperatorExpression)
        Dim b As BinaryOperatorExpression = CType(formulaExpression, BinaryOperatorExpression)
        Select Case b.Operator.Name
          Case "+" : weight = 1
          Case "-" : weight = -1
          Case Else : Throw New Exception("operator")
        End Select
        ' The left operand always gets weight 1 and the right one the operator's sign. So in
        ' R5C-R7C-R9C, parsed as (R5C-R7C)-R9C, the first row gets 1 and the other two get -1.
        parseFormula(l, b.Arg0, 1)
        parseFormula(l, b.Arg1, weight)
      Case GetType(ConstantExpression)
      Case GetType(ExternalNameExpression)
      Case GetType(ExternalReferenceExpression)
      Case GetType(FunctionExpression)
      Case GetType(MultiRangeExpression)
      Case GetType(NameExpression)
      Case GetType(ParenthesesExpression)
      Case GetType(ReferenceExpression)
      Case GetType(TableReferenceExpression)
      Case GetType(UnaryOperatorExpression)
        Dim b As UnaryOperatorExpression = CType(formulaExpression, UnaryOperatorExpression)
        Select Case b.Operator.Name
          Case "+" : weight = 1
          Case "-" : weight = -1
          Case Else : Throw New Exception("operator")
        End Select
        ' A unary sign replaces any weight passed in, so "-R5C" records that row with -1.
        parseFormula(l, b.Arg, weight)
      Case GetType(CellExpression)
        Dim cellReference As CellExpression = CType(formulaExpression, CellExpression)
        l.Add(New Tuple(Of Integer, Integer)(cellReference.Row, weight))
    End Select
  End Sub

End Class
