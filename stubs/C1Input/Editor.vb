' Stand-in for ComponentOne C1Editor (not the vendor's code), written from this project's calls:
' classRtfHtml (LoadXml/SaveRtf turn XHTML into RTF, LoadRtf/SaveXml turn RTF into XHTML). The conversion keeps paragraphs, line breaks, tabs, bold, italic and underline.
Imports System.IO
Imports System.Text
Imports System.Xml.Linq

Namespace C1.Win.C1Editor

    ''' <summary>Holds one XHTML document; loads and saves it as XHTML or RTF.</summary>
    Public Class C1Editor
        Inherits Control

        Private document As XDocument = XDocument.Parse("<html><body/></html>")

        ''' <summary>
        ''' In this stub the document is only held: the control draws nothing, nothing can be
        ''' edited, and baseUri is ignored. The real C1Editor shows the document for editing and
        ''' uses baseUri to resolve relative links and images.
        ''' </summary>
        Public Sub LoadXml(xml As String, baseUri As Uri)
            document = XDocument.Parse(xml)
        End Sub

        Public Function SaveXml() As String
            Return document.ToString(SaveOptions.DisableFormatting)
        End Function

        Public Sub LoadRtf(stream As Stream, baseUri As Uri)
            Using reader As New StreamReader(stream, Encoding.Default)
                document = rtfToXhtml(reader.ReadToEnd)
            End Using
        End Sub

        ''' <summary>
        ''' This stub drops every other kind of formatting from the RTF it writes, such as fonts,
        ''' colours, sizes, images and table borders. Every li gets a bullet, so numbered lists lose
        ''' their numbers. The real C1Editor carries such formatting into the RTF it saves.
        ''' </summary>
        Public Function SaveRtf(stream As Stream) As Boolean
            Dim rtf As New StringBuilder("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0 Segoe UI;}}\f0\fs20 ")
            Dim body As XElement = document.Root.Elements.FirstOrDefault(Function(e) e.Name.LocalName = "body")
            writeRtf(If(body, document.Root), rtf)
            rtf.Append("}")
            Dim bytes As Byte() = Encoding.ASCII.GetBytes(rtf.ToString)
            stream.Write(bytes, 0, bytes.Length)
            Return True
        End Function

        Private Shared Sub writeRtf(node As XNode, rtf As StringBuilder)
            If TypeOf node Is XText Then
                Dim t As String = System.Text.RegularExpressions.Regex.Replace(CType(node, XText).Value, "\s+", " ")
                For Each c As Char In t
                    Select Case c
                        Case "\"c, "{"c, "}"c
                            rtf.Append("\"c).Append(c)
                        Case ChrW(9)
                            rtf.Append("\tab ")
                        Case Else
                            If AscW(c) < 128 Then
                                rtf.Append(c)
                            Else
                                rtf.Append("\u").Append(CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0))).Append("?")
                            End If
                    End Select
                Next
                Return
            End If
            Dim e As XElement = TryCast(node, XElement)
            If e Is Nothing Then Return
            Dim name As String = e.Name.LocalName.ToLowerInvariant
            Select Case name
                Case "head", "style", "script", "title"
                    Return
                Case "br"
                    rtf.Append("\line ")
                    Return
            End Select
            Dim format As String = Nothing
            Select Case name
                Case "b", "strong"
                    format = "\b "
                Case "i", "em"
                    format = "\i "
                Case "u"
                    format = "\ul "
                Case "li"
                    rtf.Append("\bullet\tab ")
                Case "td", "th"
                    If e.ElementsBeforeSelf.Any Then rtf.Append("\tab ")
            End Select
            If format IsNot Nothing Then rtf.Append("{").Append(format)
            For Each child As XNode In e.Nodes
                writeRtf(child, rtf)
            Next
            If format IsNot Nothing Then rtf.Append("}")
            Select Case name
                Case "p", "div", "li", "tr", "h1", "h2", "h3", "h4", "h5", "h6"
                    rtf.Append("\par" & vbCrLf)
            End Select
        End Sub

        ''' <summary>Character formatting of a run of RTF text.</summary>
        Private Structure runFormat
            Dim bold As Boolean
            Dim italic As Boolean
            Dim underline As Boolean
        End Structure

        Private Shared ReadOnly skippedDestinations As New HashSet(Of String) From {
            "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "listtable", "listoverridetable",
            "rsidtbl", "generator", "themedata", "latentstyles", "datastore", "xmlnstbl", "mmathPr"}

        ''' <summary>
        ''' This stub skips fonts, colours, sizes and images in incoming RTF, along with every
        ''' destination in the set above, so they are lost on loading. The real C1Editor turns such
        ''' formatting into styled XHTML.
        ''' </summary>
        Private Shared Function rtfToXhtml(rtf As String) As XDocument
            Dim body As New XElement("body")
            Dim paragraph As New XElement("p")
            Dim fmt As New runFormat
            Dim stack As New Stack(Of Tuple(Of runFormat, Boolean, Integer))
            Dim skip As Boolean = False
            Dim ucSkip As Integer = 1
            Dim pendingSkip As Integer = 0
            Dim text As New StringBuilder
            Dim ansi As Encoding = Encoding.GetEncoding(1252)

            Dim flush = Sub()
                            If text.Length = 0 Then Return
                            Dim run As Object = text.ToString
                            If fmt.underline Then run = New XElement("u", run)
                            If fmt.italic Then run = New XElement("i", run)
                            If fmt.bold Then run = New XElement("b", run)
                            paragraph.Add(run)
                            text.Clear()
                        End Sub
            Dim addChar = Sub(c As String)
                              If pendingSkip > 0 Then
                                  pendingSkip -= 1
                              ElseIf Not skip Then
                                  text.Append(c)
                              End If
                          End Sub

            Dim i As Integer = 0
            Do While i < rtf.Length
                Dim c As Char = rtf(i)
                Select Case c
                    Case "{"c
                        flush()
                        stack.Push(Tuple.Create(fmt, skip, ucSkip))
                        i += 1
                    Case "}"c
                        flush()
                        If stack.Count > 0 Then
                            Dim s = stack.Pop
                            fmt = s.Item1 : skip = s.Item2 : ucSkip = s.Item3
                        End If
                        i += 1
                    Case "\"c
                        i += 1
                        If i >= rtf.Length Then Exit Do
                        Dim n As Char = rtf(i)
                        If n = "\"c OrElse n = "{"c OrElse n = "}"c Then
                            addChar(n)
                            i += 1
                        ElseIf n = "'"c Then
                            addChar(ansi.GetString({Convert.ToByte(rtf.Substring(i + 1, 2), 16)}))
                            i += 3
                        ElseIf n = "*"c Then
                            skip = True
                            i += 1
                        ElseIf Char.IsLetter(n) Then
                            Dim start As Integer = i
                            Do While i < rtf.Length AndAlso Char.IsLetter(rtf(i))
                                i += 1
                            Loop
                            Dim word As String = rtf.Substring(start, i - start)
                            Dim pstart As Integer = i
                            If i < rtf.Length AndAlso rtf(i) = "-"c Then i += 1
                            Do While i < rtf.Length AndAlso Char.IsDigit(rtf(i))
                                i += 1
                            Loop
                            Dim hasParam As Boolean = i > pstart
                            Dim param As Integer = If(hasParam, CInt(rtf.Substring(pstart, i - pstart)), 1)
                            If i < rtf.Length AndAlso rtf(i) = " "c Then i += 1
                            If skippedDestinations.Contains(word) Then
                                skip = True
                            ElseIf Not skip Then
                                Select Case word
                                    Case "par"
                                        flush()
                                        body.Add(paragraph)
                                        paragraph = New XElement("p")
                                    Case "line"
                                        flush()
                                        paragraph.Add(New XElement("br"))
                                    Case "tab"
                                        addChar(vbTab)
                                    Case "b"
                                        flush() : fmt.bold = (param <> 0)
                                    Case "i"
                                        flush() : fmt.italic = (param <> 0)
                                    Case "ul"
                                        flush() : fmt.underline = (param <> 0)
                                    Case "ulnone"
                                        flush() : fmt.underline = False
                                    Case "plain"
                                        flush() : fmt = New runFormat
                                    Case "uc"
                                        ucSkip = param
                                    Case "u"
                                        addChar(ChrW(If(param < 0, param + 65536, param)))
                                        pendingSkip = ucSkip
                                    Case "emdash"
                                        addChar(ChrW(&H2014))
                                    Case "endash"
                                        addChar(ChrW(&H2013))
                                    Case "bullet"
                                        addChar(ChrW(&H2022))
                                End Select
                            End If
                        Else
                            i += 1
                        End If
                    Case ControlChars.Cr, ControlChars.Lf
                        i += 1
                    Case Else
                        addChar(c)
                        i += 1
                End Select
            Loop
            flush()
            If paragraph.HasElements OrElse Not paragraph.IsEmpty Then body.Add(paragraph)
            Return New XDocument(New XElement("html", body))
        End Function
    End Class

End Namespace
