' Stand-in for FarPoint Spread's calc engine (not the vendor's code), written from this project's calls: the formula
' parser behind ParseFormula. The project writes R1C1 formulas: row formulas "+R4C-R8C" (absolute row, the formula's own
' column), "+0", cell formulas "NIL()", "NULL()", "42", footer totals "SUM('In progress'!C3)" (a whole column of a named
' sheet). Precedence, highest first: reference ":", prefix + -, ^, * /, + -, &, comparisons; binary operators are
' left-associative. A1 cell references (B3, $B$3, B3:C5) are read when the sheet is not in R1C1 style. A formula it
' cannot read throws FormatException.

Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace FarPoint.CalcEngine

    Friend NotInheritable Class CalcFormulaParser

        Private Shared ReadOnly r1c1Pattern As New Regex("\G(?<r>R(?:\[(?<ro>[+-]?\d+)\]|(?<ra>\d+))?)?(?<c>C(?:\[(?<co>[+-]?\d+)\]|(?<ca>\d+))?)?", RegexOptions.IgnoreCase)
        Private Shared ReadOnly a1Pattern As New Regex("\G(?<cd>\$?)(?<col>[A-Za-z]{1,3})(?<rd>\$?)(?<row>\d+)")
        Private Shared ReadOnly numberPattern As New Regex("\G(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?")
        Private Shared ReadOnly namePattern As New Regex("\G[A-Za-z_\\][A-Za-z0-9_.]*")
        Private Shared ReadOnly errorPattern As New Regex("\G#(NULL!|DIV/0!|VALUE!|REF!|NAME\?|NUM!|N/A)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly comparisonOperators As String() = {"<>", "<=", ">=", "=", "<", ">"}

        Private ReadOnly text As String
        Private ReadOnly baseRow As Integer
        Private ReadOnly baseColumn As Integer
        Private ReadOnly r1c1 As Boolean
        Private position As Integer

        Friend Sub New(text As String, baseRow As Integer, baseColumn As Integer, r1c1 As Boolean)
            Me.text = text
            Me.baseRow = baseRow
            Me.baseColumn = baseColumn
            Me.r1c1 = r1c1
        End Sub

        Friend Function parse() As Expression
            skipSpaces()
            If position < text.Length AndAlso text(position) = "="c Then position += 1
            Dim result = parseComparison()
            skipSpaces()
            If position < text.Length Then fail("unexpected '" & text(position) & "'")
            Return result
        End Function

        '------------------------------------------------------------- operators

        Private Function parseComparison() As Expression
            Dim left = parseConcatenation()
            Do
                Dim op = takeOperator(comparisonOperators)
                If op Is Nothing Then Return left
                left = New BinaryOperatorExpression(New OperatorInfo(op), left, parseConcatenation())
            Loop
        End Function

        Private Function parseConcatenation() As Expression
            Dim left = parseAdditive()
            Do
                Dim op = takeOperator({"&"})
                If op Is Nothing Then Return left
                left = New BinaryOperatorExpression(New OperatorInfo(op), left, parseAdditive())
            Loop
        End Function

        Private Function parseAdditive() As Expression
            Dim left = parseMultiplicative()
            Do
                Dim op = takeOperator({"+", "-"})
                If op Is Nothing Then Return left
                left = New BinaryOperatorExpression(New OperatorInfo(op), left, parseMultiplicative())
            Loop
        End Function

        Private Function parseMultiplicative() As Expression
            Dim left = parsePower()
            Do
                Dim op = takeOperator({"*", "/"})
                If op Is Nothing Then Return left
                left = New BinaryOperatorExpression(New OperatorInfo(op), left, parsePower())
            Loop
        End Function

        Private Function parsePower() As Expression
            Dim left = parseUnary()
            Do
                Dim op = takeOperator({"^"})
                If op Is Nothing Then Return left
                left = New BinaryOperatorExpression(New OperatorInfo(op), left, parseUnary())
            Loop
        End Function

        Private Function parseUnary() As Expression
            Dim op = takeOperator({"+", "-"})
            If op Is Nothing Then Return parsePrimary()
            Return New UnaryOperatorExpression(New OperatorInfo(op), parseUnary())
        End Function

        '------------------------------------------------------------- operands

        Private Function parsePrimary() As Expression
            skipSpaces()
            If position >= text.Length Then fail("operand expected")
            Dim c = text(position)
            Dim m As Match

            If c = "("c Then
                position += 1
                Dim inner = parseComparison()
                expect(")"c)
                Return New ParenthesesExpression(inner)
            End If
            If c = """"c Then Return New ConstantExpression(readString())
            If c = "'"c Then
                Dim sheetName = readQuotedSheetName()
                expect("!"c)
                Return parseSheetItem(sheetName)
            End If
            m = errorPattern.Match(text, position)
            If m.Success Then
                position += m.Length
                Return New ConstantExpression(CalcError.fromText(m.Value))
            End If
            m = numberPattern.Match(text, position)
            If m.Success Then
                position += m.Length
                Return New ConstantExpression(Double.Parse(m.Value, NumberStyles.Float, CultureInfo.InvariantCulture))
            End If

            Dim reference = tryReadReference()
            If reference IsNot Nothing Then Return reference

            m = namePattern.Match(text, position)
            If Not m.Success Then fail("unexpected '" & c & "'")
            position += m.Length
            Dim name = m.Value
            skipSpaces()
            If position < text.Length AndAlso text(position) = "("c Then
                position += 1
                Return New FunctionExpression(name.ToUpperInvariant, readArguments())
            End If
            If position < text.Length AndAlso text(position) = "!"c Then
                position += 1
                Return parseSheetItem(name)
            End If
            If String.Equals(name, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return New ConstantExpression(True)
            If String.Equals(name, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return New ConstantExpression(False)
            Return New NameExpression(name)
        End Function

        ''' <summary>What follows "Sheet!": a reference, else a name.</summary>
        Private Function parseSheetItem(sheetName As String) As Expression
            Dim reference = tryReadReference()
            If reference IsNot Nothing Then Return New ExternalReferenceExpression(sheetName, reference)
            Dim m = namePattern.Match(text, position)
            If Not m.Success Then fail("reference expected after '" & sheetName & "!'")
            position += m.Length
            Return New ExternalNameExpression(sheetName, m.Value)
        End Function

        Private Function readArguments() As Expression()
            Dim args As New List(Of Expression)
            skipSpaces()
            If position < text.Length AndAlso text(position) = ")"c Then
                position += 1
                Return args.ToArray
            End If
            Do
                args.Add(parseComparison())
                skipSpaces()
                If position < text.Length AndAlso text(position) = ","c Then
                    position += 1
                Else
                    expect(")"c)
                    Return args.ToArray
                End If
            Loop
        End Function

        '------------------------------------------------------------- references

        ''' <summary>A cell, a range ("first:last"), a whole column or row; Nothing (position kept) when none starts here.</summary>
        Private Function tryReadReference() As Expression
            Dim start = position
            Dim first = readReferencePart()
            If first Is Nothing Then Return Nothing
            Dim afterFirst = position
            skipSpaces()
            If position < text.Length AndAlso text(position) = ":"c Then
                position += 1
                skipSpaces()
                Dim last = readReferencePart()
                If last IsNot Nothing AndAlso last.hasRow = first.hasRow AndAlso last.hasColumn = first.hasColumn Then
                    Return makeReference(first, last)
                End If
            End If
            position = afterFirst
            If first.hasRow AndAlso first.hasColumn Then
                Return New CellExpression(first.row, first.column, baseRow, baseColumn)
            End If
            Return makeReference(first, first)
        End Function

        Private Function makeReference(first As ReferencePart, last As ReferencePart) As ReferenceExpression
            Return New ReferenceExpression(first.row, first.column, last.row, last.column, Not first.hasRow, Not first.hasColumn, baseRow, baseColumn)
        End Function

        Private Class ReferencePart
            Friend hasRow, hasColumn As Boolean
            Friend row, column As CalcCoordinate
        End Class

        Private Function readReferencePart() As ReferencePart
            Dim m = If(r1c1, r1c1Pattern, a1Pattern).Match(text, position)
            If Not m.Success OrElse m.Length = 0 Then Return Nothing
            Dim after = position + m.Length
            ' "ROUND(", "CHOOSE(", "Revenue": letters that only start a longer name are no reference.
            If after < text.Length AndAlso (Char.IsLetterOrDigit(text(after)) OrElse text(after) = "_"c OrElse text(after) = "."c OrElse text(after) = "("c OrElse text(after) = "!"c) Then Return Nothing
            Dim part As New ReferencePart
            If r1c1 Then
                part.hasRow = m.Groups("r").Success
                part.hasColumn = m.Groups("c").Success
                If part.hasRow Then part.row = r1c1Coordinate(m.Groups("ro"), m.Groups("ra"))
                If part.hasColumn Then part.column = r1c1Coordinate(m.Groups("co"), m.Groups("ca"))
            Else
                part.hasRow = True
                part.hasColumn = True
                Dim row = Integer.Parse(m.Groups("row").Value, CultureInfo.InvariantCulture) - 1
                Dim column = 0
                For Each letter In m.Groups("col").Value.ToUpperInvariant
                    column = column * 26 + (AscW(letter) - AscW("A"c) + 1)
                Next
                column -= 1
                ' A relative A1 reference keeps its distance to the cell the formula was written for.
                part.row = If(m.Groups("rd").Value = "$", New CalcCoordinate(row, False), New CalcCoordinate(row - baseRow, True))
                part.column = If(m.Groups("cd").Value = "$", New CalcCoordinate(column, False), New CalcCoordinate(column - baseColumn, True))
            End If
            position = after
            Return part
        End Function

        ''' <summary>R4 is absolute row index 3; R[-1] and a bare R are offsets from the base cell.</summary>
        Private Shared Function r1c1Coordinate(offset As Group, absolute As Group) As CalcCoordinate
            If absolute.Success Then Return New CalcCoordinate(Integer.Parse(absolute.Value, CultureInfo.InvariantCulture) - 1, False)
            If offset.Success Then Return New CalcCoordinate(Integer.Parse(offset.Value, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture), True)
            Return New CalcCoordinate(0, True)
        End Function

        '------------------------------------------------------------- text

        Private Function readString() As String
            Dim result As New System.Text.StringBuilder
            position += 1
            Do
                If position >= text.Length Then fail("unterminated text")
                Dim c = text(position)
                position += 1
                If c = """"c Then
                    If position < text.Length AndAlso text(position) = """"c Then
                        result.Append(""""c)
                        position += 1
                    Else
                        Return result.ToString
                    End If
                Else
                    result.Append(c)
                End If
            Loop
        End Function

        Private Function readQuotedSheetName() As String
            Dim result As New System.Text.StringBuilder
            position += 1
            Do
                If position >= text.Length Then fail("unterminated sheet name")
                Dim c = text(position)
                position += 1
                If c = "'"c Then
                    If position < text.Length AndAlso text(position) = "'"c Then
                        result.Append("'"c)
                        position += 1
                    Else
                        Return result.ToString
                    End If
                Else
                    result.Append(c)
                End If
            Loop
        End Function

        Private Function takeOperator(candidates As String()) As String
            skipSpaces()
            For Each candidate In candidates
                If String.CompareOrdinal(text, position, candidate, 0, candidate.Length) = 0 Then
                    position += candidate.Length
                    Return candidate
                End If
            Next
            Return Nothing
        End Function

        Private Sub expect(c As Char)
            skipSpaces()
            If position >= text.Length OrElse text(position) <> c Then fail("'" & c & "' expected")
            position += 1
        End Sub

        Private Sub skipSpaces()
            While position < text.Length AndAlso Char.IsWhiteSpace(text(position))
                position += 1
            End While
        End Sub

        Private Sub fail(message As String)
            Throw New FormatException("Formula """ & text & """ is not valid at position " & (position + 1).ToString(CultureInfo.InvariantCulture) & ": " & message & ".")
        End Sub

    End Class

End Namespace
