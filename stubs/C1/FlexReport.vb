' Stand-in for ComponentOne FlexReport, namespace C1.Win.FlexReport (not the vendor's code), written from this
' project's calls. A plain stand-in, not a report renderer: the ReportDefinition is a small XML text (see
' formContractSchedules.resx) declaring the parameters and the fields of the page header and of the detail
' rows (with their column headers, bands, formats, sums), grey-bar shading and record groups. Generate walks
' the data source's recordset (IC1FlexReportRecordset, as classFRRecordset implements it), evaluates each
' field ("=name" takes a parameter's value, else the record's field of that name; other text is literal),
' sums the Sum fields per section, cuts the lines into pages (PageCount) and raises GenerateCompleted. The
' C1FlexViewer stand-in paints those pages.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml.Linq

Namespace C1.Win.FlexReport

    Public Interface IC1FlexReportRecordset
        ReadOnly Property Count As Integer
        Sub MoveFirst()
        Sub MoveLast()
        Sub MovePrevious()
        Sub MoveNext()
        Sub SetBookmark(bkmk As Integer)
        Function GetFieldNames() As String()
        Function GetFieldTypes() As Type()
        Function GetFieldValue(fieldIndex As Integer) As Object
        Function BOF() As Boolean
        Function EOF() As Boolean
        Function GetBookmark() As Integer
    End Interface

    Public Class DataSource
        Public Property Name As String = ""
        ''' <summary>An IC1FlexReportRecordset the report reads its records from.</summary>
        Public Property Recordset As Object
    End Class

    Public Class DataSourceCollection : Inherits System.Collections.ObjectModel.Collection(Of DataSource)
    End Class

    Public Class ReportParameter
        Inherits C1.Win.C1Document.Parameter
    End Class

    ''' <summary>The parameters the report definition declares, by name (Nothing for a name it does not declare).</summary>
    Public Class ReportParameterCollection : Implements IEnumerable
        Private ReadOnly list As New List(Of ReportParameter)
        Default Public ReadOnly Property Item(name As String) As ReportParameter
            Get
                Return list.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Friend Sub Add(p As ReportParameter)
            list.Add(p)
        End Sub
        Friend Sub Clear()
            list.Clear()
        End Sub
        ''' <summary>Enumerates the parameters as Object, so callers may name their own parameter type.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function
    End Class

    Public Class FieldBase
        Public Property Name As String = ""
        Public Property Tag As Object
        ''' <summary>Section of the definition the field sits in: PageHeader or Detail.</summary>
        Friend Property Section As String = ""
        Friend Property Header As String = ""
        Friend Property Band As String = ""
        Friend Property Format As String = ""
        Friend Property Sum As Boolean
        Friend Property Visible As String = ""
        Friend Property Align As String = ""
    End Class

    ''' <summary>Font of a report field: a System.Drawing.Font, converting to and from it.</summary>
    Public Class ReportFont
        Public ReadOnly Property Font As Font
        Public Sub New(font As Font)
            Me.Font = font
        End Sub
        Public ReadOnly Property Size As Single
            Get
                Return Font.Size
            End Get
        End Property
        Public Shared Widening Operator CType(f As Font) As ReportFont
            Return If(f Is Nothing, Nothing, New ReportFont(f))
        End Operator
        Public Shared Widening Operator CType(f As ReportFont) As Font
            Return If(f Is Nothing, Nothing, f.Font)
        End Operator
    End Class

    Public Class TextField : Inherits FieldBase
        Public Property Font As ReportFont = New Font("Arial", 9.0F)
        ''' <summary>The field's expression: "=name" or literal text.</summary>
        Public Property Text As String = ""
    End Class

    ''' <summary>The fields the report definition declares, by name (Nothing for a name it does not declare).</summary>
    Public Class FieldCollection : Implements IEnumerable(Of FieldBase)
        Private ReadOnly list As New List(Of FieldBase)
        Default Public ReadOnly Property Item(name As String) As FieldBase
            Get
                Return list.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Friend Sub Add(f As FieldBase)
            list.Add(f)
        End Sub
        Friend Sub Clear()
            list.Clear()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of FieldBase) Implements IEnumerable(Of FieldBase).GetEnumerator
            Return list.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function
    End Class

    ''' <summary>Kinds of line of a generated page.</summary>
    Friend Enum ReportLineKind
        Heading
        Band
        ColumnHeader
        Row
        Total
        GroupTitle
        Blank
    End Enum

    ''' <summary>A line of a generated page: its cells (one per detail column, Heading lines one cell).</summary>
    Friend Class ReportLine
        Public Kind As ReportLineKind
        Public Cells As String()
        ''' <summary>Columns each cell spans (Band lines); Nothing means one each.</summary>
        Public Spans As Integer()
        Public Align As HorizontalAlignment()
        Public Font As Font
        ''' <summary>Background of the line (grey bar), Color.Empty for none.</summary>
        Public Shade As Color = Color.Empty
    End Class

    ''' <summary>A generated page: the page header lines, then this page's part of the body.</summary>
    Friend Class ReportPage
        Public ReadOnly Lines As New List(Of ReportLine)
    End Class

    Public Class C1FlexReport : Inherits Component
        ''' <summary>Body lines (rows, totals, group titles) per page.</summary>
        Private Const bodyLinesPerPage As Integer = 40
        Private _reportDefinition As String
        Private title As String = ""
        Private greyBar As String = ""
        Private greyBarColor As String = ""
        Private totalTitle As String = ""
        Private ReadOnly groups As New List(Of XElement)

        Public Property ReportName As String = ""
        Public Property DataSource As DataSource
        Public ReadOnly Property DataSources As New DataSourceCollection
        Public ReadOnly Property Parameters As New ReportParameterCollection
        Public ReadOnly Property Fields As New FieldCollection
        Public Event GenerateCompleted As AsyncCompletedEventHandler

        ''' <summary>Pages of the last Generate (none before it or after Clear).</summary>
        Friend ReadOnly Property Pages As New List(Of ReportPage)
        ''' <summary>Raised when the generated content changes (Generate or Clear).</summary>
        Friend Event DocumentChanged As EventHandler

        ''' <summary>The report definition (XML); setting it declares the report's parameters and fields.</summary>
        Public Property ReportDefinition As String
            Get
                Return _reportDefinition
            End Get
            Set(value As String)
                _reportDefinition = value
                load(value)
            End Set
        End Property

        Public ReadOnly Property ActualCulture As CultureInfo
            Get
                Return CultureInfo.CurrentCulture
            End Get
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return Pages.Count
            End Get
        End Property

        Private Sub load(definition As String)
            Parameters.Clear()
            Fields.Clear()
            groups.Clear()
            If String.IsNullOrWhiteSpace(definition) Then Exit Sub
            Dim report As XElement = XElement.Parse(definition)
            title = attr(report, "Title")
            For Each p As XElement In report.Elements("Parameters").Elements("Parameter")
                Parameters.Add(New ReportParameter With {.Name = attr(p, "Name"), .Value = attr(p, "Value")})
            Next
            For Each section As XElement In {report.Element("PageHeader"), report.Element("Detail")}
                If section Is Nothing Then Continue For
                For Each f As XElement In section.Elements("Field")
                    Dim font As Font = New Font("Arial", 9.0F)
                    If attr(f, "Font") <> "" Then font = CType(New FontConverter().ConvertFromInvariantString(attr(f, "Font")), Font)
                    Fields.Add(New TextField With {.Name = attr(f, "Name"), .Text = attr(f, "Text"), .Font = font,
                        .Tag = If(attr(f, "Tag") = "", Nothing, attr(f, "Tag")), .Section = section.Name.LocalName,
                        .Header = attr(f, "Header"), .Band = attr(f, "Band"), .Format = attr(f, "Format"),
                        .Sum = attr(f, "Sum") = "True", .Visible = attr(f, "Visible"), .Align = attr(f, "Align")})
                Next
            Next
            Dim detail As XElement = report.Element("Detail")
            If detail IsNot Nothing Then
                greyBar = attr(detail, "GreyBar")
                greyBarColor = attr(detail, "GreyBarColor")
                totalTitle = attr(detail, "TotalTitle")
            End If
            groups.AddRange(report.Elements("Group"))
        End Sub

        Private Shared Function attr(e As XElement, name As String) As String
            Return If(e.Attribute(name) Is Nothing, "", e.Attribute(name).Value)
        End Function

        ''' <summary>"=name": the parameter of that name, else the record's field; anything else is literal text.</summary>
        Private Function eval(expression As String, record As Dictionary(Of String, Object)) As Object
            If Not expression.StartsWith("=") Then Return expression
            Dim name As String = expression.Substring(1).Trim
            Dim p As ReportParameter = Parameters(name)
            If p IsNot Nothing Then Return p.Value
            Dim v As Object = Nothing
            If record IsNot Nothing AndAlso record.TryGetValue(name, v) Then Return v
            Return Nothing
        End Function

        Private Function isTrue(expression As String) As Boolean
            If expression = "" Then Return True
            Dim v As Object = eval(expression, Nothing)
            Dim b As Boolean
            If TypeOf v Is Boolean Then Return CBool(v)
            Return Boolean.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), b) AndAlso b
        End Function

        Private Function formatValue(v As Object, format As String) As String
            Dim fmt As String = Convert.ToString(eval(format, Nothing), CultureInfo.InvariantCulture)
            If TypeOf v Is IFormattable AndAlso Not String.IsNullOrEmpty(fmt) Then Return DirectCast(v, IFormattable).ToString(fmt, ActualCulture)
            Return Convert.ToString(v, ActualCulture)
        End Function

        Private Shared Function isNumber(v As Object) As Boolean
            Return TypeOf v Is Decimal OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Integer OrElse TypeOf v Is Long
        End Function

        ''' <summary>Reads every record of DataSource.Recordset and lays the report out in pages.</summary>
        Public Sub Generate()
            Build()
            RaiseEvent GenerateCompleted(Me, New AsyncCompletedEventArgs(Nothing, False, Nothing))
        End Sub

        ''' <summary>Builds the pages now and reports GenerateCompleted later through the caller's message loop.</summary>
        Public Sub GenerateAsync()
            Build()
            Dim ctx As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
            Dim done As Threading.SendOrPostCallback = Sub(s) RaiseEvent GenerateCompleted(Me, New AsyncCompletedEventArgs(Nothing, False, Nothing))
            If ctx IsNot Nothing Then
                ctx.Post(done, Nothing)
            Else
                done(Nothing)
            End If
        End Sub

        Private Sub Build()
            Pages.Clear()
            Dim columns As List(Of TextField) = Fields.OfType(Of TextField).Where(Function(f) f.Section = "Detail" AndAlso isTrue(f.Visible)).ToList
            Dim rowFont As Font = If(columns.Count = 0, New Font("Arial", 9.0F), CType(columns(0).Font, Font))

            ' records of the recordset, by field name
            Dim records As New List(Of Dictionary(Of String, Object))
            Dim rs As IC1FlexReportRecordset = If(DataSource Is Nothing, Nothing, TryCast(DataSource.Recordset, IC1FlexReportRecordset))
            If rs IsNot Nothing AndAlso rs.Count > 0 Then
                Dim names As String() = rs.GetFieldNames
                rs.MoveFirst()
                Do While Not rs.EOF
                    Dim record As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i As Integer = 0 To names.Length - 1
                        record(names(i)) = rs.GetFieldValue(i)
                    Next
                    records.Add(record)
                    Dim before As Integer = rs.GetBookmark
                    rs.MoveNext()
                    If rs.GetBookmark = before Then Exit Do
                Loop
            End If

            ' page header: the visible header fields, then bands and column headers
            Dim header As New List(Of ReportLine)
            For Each f As TextField In Fields.OfType(Of TextField).Where(Function(x) x.Section = "PageHeader")
                If Not isTrue(f.Visible) Then Continue For
                Dim a As HorizontalAlignment = If(f.Align = "Right", HorizontalAlignment.Right, If(f.Align = "Left", HorizontalAlignment.Left, HorizontalAlignment.Center))
                header.Add(New ReportLine With {.Kind = ReportLineKind.Heading, .Cells = {Convert.ToString(eval(f.Text, Nothing), ActualCulture)}, .Align = {a}, .Font = f.Font})
            Next
            If header.Count = 0 AndAlso title <> "" Then header.Add(New ReportLine With {.Kind = ReportLineKind.Heading, .Cells = {title}, .Align = {HorizontalAlignment.Center}, .Font = rowFont})
            header.Add(New ReportLine With {.Kind = ReportLineKind.Blank, .Cells = {""}, .Font = rowFont})
            If columns.Any(Function(c) c.Band <> "") Then
                Dim cells As New List(Of String), spans As New List(Of Integer)
                For Each c As TextField In columns
                    If cells.Count > 0 AndAlso c.Band <> "" AndAlso columns(columns.IndexOf(c) - 1).Band = c.Band Then
                        spans(spans.Count - 1) += 1
                    Else
                        cells.Add(Convert.ToString(eval(c.Band, Nothing), ActualCulture))
                        spans.Add(1)
                    End If
                Next
                header.Add(New ReportLine With {.Kind = ReportLineKind.Band, .Cells = cells.ToArray, .Spans = spans.ToArray,
                    .Align = cells.Select(Function(x) HorizontalAlignment.Center).ToArray, .Font = rowFont})
            End If
            Dim aligns As HorizontalAlignment() = columns.Select(Function(c) If(c.Format <> "", HorizontalAlignment.Right, HorizontalAlignment.Left)).ToArray
            header.Add(New ReportLine With {.Kind = ReportLineKind.ColumnHeader, .Cells = columns.Select(Function(c) c.Header).ToArray, .Align = aligns, .Font = rowFont})

            ' body: the records outside any group with their totals, then each group under its title
            Dim body As New List(Of ReportLine)
            Dim shade As Color = Color.Empty
            If isTrue(greyBar) AndAlso greyBar <> "" Then
                Dim c As Object = eval(greyBarColor, Nothing)
                shade = If(TypeOf c Is Color, CType(c, Color), Color.LightGray)
            End If
            Dim grouped As New HashSet(Of Dictionary(Of String, Object))
            Dim sections As New List(Of Tuple(Of String, String, List(Of Dictionary(Of String, Object))))
            For Each g As XElement In groups
                Dim members = records.Where(Function(r) r.ContainsKey(attr(g, "Field")) AndAlso Convert.ToString(r(attr(g, "Field")), CultureInfo.InvariantCulture) = attr(g, "Value")).ToList
                members.ForEach(Sub(r) grouped.Add(r))
                sections.Add(Tuple.Create(Convert.ToString(eval(attr(g, "Title"), Nothing), ActualCulture), attr(g, "TotalTitle"), members))
            Next
            sections.Insert(0, Tuple.Create("", totalTitle, records.Where(Function(r) Not grouped.Contains(r)).ToList))
            For Each s In sections
                If s.Item1 <> "" Then
                    If s.Item3.Count = 0 Then Continue For
                    body.Add(New ReportLine With {.Kind = ReportLineKind.Blank, .Cells = {""}, .Font = rowFont})
                    body.Add(New ReportLine With {.Kind = ReportLineKind.GroupTitle, .Cells = {s.Item1}, .Align = {HorizontalAlignment.Left}, .Font = New Font(rowFont, FontStyle.Bold)})
                End If
                Dim sums(columns.Count - 1) As Decimal
                For i As Integer = 0 To s.Item3.Count - 1
                    Dim record = s.Item3(i)
                    Dim cells(columns.Count - 1) As String
                    For c As Integer = 0 To columns.Count - 1
                        Dim v As Object = eval(columns(c).Text, record)
                        cells(c) = formatValue(v, columns(c).Format)
                        If columns(c).Sum AndAlso isNumber(v) Then sums(c) += Convert.ToDecimal(v)
                    Next
                    body.Add(New ReportLine With {.Kind = ReportLineKind.Row, .Cells = cells, .Align = aligns, .Font = rowFont,
                        .Shade = If(i Mod 2 = 1, shade, Color.Empty)})
                Next
                If columns.Any(Function(c) c.Sum) Then
                    Dim cells(columns.Count - 1) As String
                    For c As Integer = 0 To columns.Count - 1
                        cells(c) = If(columns(c).Sum, formatValue(sums(c), columns(c).Format), "")
                    Next
                    If columns.Count > 0 AndAlso Not columns(0).Sum Then cells(0) = s.Item2
                    body.Add(New ReportLine With {.Kind = ReportLineKind.Total, .Cells = cells, .Align = aligns, .Font = New Font(rowFont, FontStyle.Bold)})
                End If
            Next

            ' pages: the header on each, the body cut into pieces
            Dim start As Integer = 0
            Do
                Dim page As New ReportPage
                page.Lines.AddRange(header)
                page.Lines.AddRange(body.Skip(start).Take(bodyLinesPerPage))
                Pages.Add(page)
                start += bodyLinesPerPage
            Loop While start < body.Count
            RaiseEvent DocumentChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Drops the generated pages.</summary>
        Public Sub Clear()
            Pages.Clear()
            RaiseEvent DocumentChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1Document

    ''' <summary>A report parameter (name and value), as moduleSysControls.listParameters enumerates them.</summary>
    Public Class Parameter
        Public Property Name As String = ""
        Public Property Value As Object
    End Class

End Namespace
