' Word-wraps text into lines that fit a pixel width and measures the block they fill. parse splits
' the text into paragraphs at line breaks, fills each line with as many space-separated words as
' fit, and leaves the lines, line height and size in the public fields. getPreferredParagraphSize
' scales its inputs by a zoom factor and adds cell padding around parse.
Imports System.Drawing
Imports FarPoint.Win.Spread

Public Class classParagraphLines

    Public lineHeight As Integer

    Public size As Size

    Public lines As String()

    Public paragraphIndent As Integer

    Public lineIndent As Integer

    Public Function parse(g As Graphics, f As Font, paragraphs As String, indent As Integer, targetWidth As Integer) As Size

        ' A zero or positive indent shifts each paragraph's first line, while a negative one
        ' indents its wrapped lines instead.
        If indent >= 0 Then
            paragraphIndent = indent
            lineIndent = 0
        Else
            paragraphIndent = 0
            lineIndent = -indent
        End If

        If String.IsNullOrEmpty(paragraphs) Then
            lines = New String() {}
            size = Size.Empty
            Return size
        End If

        Dim p As Integer
        Dim lineIndex As Integer = 0
        Dim sizeOfSpace = measureTextSize(" ", g, f)
        ' Splitting on both CR and LF, with empty entries removed, means blank lines between
        ' paragraphs produce no lines.
        Dim ls = paragraphs.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

        lineHeight = measureTextSize("Testing", g, f).Height
        Dim maxWidth As Integer = 0

        Dim lineWidth As Integer = 0
        ' Text of line breaks alone gives no lines, not those of an earlier parse.
        lines = New String() {}

        For Each l As String In ls

            ReDim Preserve lines(lineIndex)
            ' Each paragraph's first line takes the paragraph indent, its wrapped lines the line indent.
            Dim paragraphLineIndex = lineIndex

            Dim n = 0
            Dim r = l.Split(" ")
            lineWidth = 0
            While n < r.Count

                'mainly used to calculate word size
                Dim sizeOfWord As Size = measureTextSize(r(n), g, f)

                If lineWidth > 0 Then

                    ' Indents count toward the width but are not added to the line text. With
                    ' targetWidth 100, a space 5 wide and words 40 wide, the second word fits at
                    ' 85, but the third would reach 130 and starts a new line.
                    If lineWidth + sizeOfSpace.Width + sizeOfWord.Width <= targetWidth Then
                        lines(lineIndex) = lines(lineIndex) + " " + r(n)
                        p += 1
                        lineWidth += sizeOfSpace.Width + sizeOfWord.Width
                    Else

                        lineIndex += 1
                        maxWidth = Math.Max(maxWidth, lineWidth)
                        p = 1
                        ReDim Preserve lines(lineIndex)
                        lines(lineIndex) = r(n)
                        ' A word wider than targetWidth still gets a line of its own, so the
                        ' returned width can exceed targetWidth.
                        lineWidth = lineIndent + sizeOfWord.Width
                    End If

                Else
                    lines(lineIndex) = r(n)
                    If lineIndex > paragraphLineIndex Then
                        lineWidth = lineIndent + sizeOfWord.Width
                    Else
                        lineWidth = paragraphIndent + sizeOfWord.Width
                    End If
                End If

                n += 1
            End While

            maxWidth = Math.Max(maxWidth, lineWidth)
            lineIndex += 1
        Next

        maxWidth = Math.Max(maxWidth, lineWidth)

        ' Height is the number of wrapped lines times the height measured for a sample string.
        size = New Size(maxWidth, lines.Count * lineHeight)
        Return size

    End Function

    Public Function getPreferredParagraphSize(g As Graphics, f As Font, paragraph As String, cellPadding As CellPadding, indent As Integer, targetWidth As Integer, zoomfactor As Single) As Size

        If zoomfactor <> 1 Then
            f = New Font(f.FontFamily, f.SizeInPoints * zoomfactor, f.Style)
            indent = CInt(indent * zoomfactor)
            targetWidth = CInt(targetWidth * zoomfactor)
        End If

        ' Padding is taken off the width before wrapping and added back to the result, and the
        ' zoom factor does not scale it.
        Dim sizeNeeded = parse(g, f, paragraph, indent, targetWidth - cellPadding.Horizontal)

        Return New Size(sizeNeeded.Width + cellPadding.Horizontal, sizeNeeded.Height + cellPadding.Vertical)
    End Function

End Class
