' Stand-in for ComponentOne FlexReport, namespace C1.Win.FlexReport (not the vendor's code), written from this
' project's calls. A plain stand-in without layout rendering: parameters and fields are created on first access
' by name, data sources hold a recordset (IC1FlexReportRecordset, as classFRRecordset implements it), and
' Generate walks that recordset into rows of field values, keeps them with the parameter values and raises
' GenerateCompleted.
Imports System.ComponentModel
Imports System.Globalization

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

    ''' <summary>Report parameters by name; a name not yet known is added on first access.</summary>
    Public Class ReportParameterCollection : Implements IEnumerable
        Private ReadOnly list As New List(Of ReportParameter)
        Default Public ReadOnly Property Item(name As String) As ReportParameter
            Get
                Dim p As ReportParameter = list.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then
                    p = New ReportParameter With {.Name = name}
                    list.Add(p)
                End If
                Return p
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property
        ''' <summary>Enumerates the parameters as Object, so callers may name their own parameter type.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function
    End Class

    Public Class FieldBase
        Public Property Name As String = ""
        Public Property Tag As Object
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
        Public Property Text As String = ""
    End Class

    ''' <summary>Report fields by name; a name not yet known is added as a TextField on first access.</summary>
    Public Class FieldCollection : Implements IEnumerable(Of FieldBase)
        Private ReadOnly list As New List(Of FieldBase)
        Default Public ReadOnly Property Item(name As String) As FieldBase
            Get
                Dim f As FieldBase = list.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
                If f Is Nothing Then
                    f = New TextField With {.Name = name}
                    list.Add(f)
                End If
                Return f
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of FieldBase) Implements IEnumerable(Of FieldBase).GetEnumerator
            Return list.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function
    End Class

    Public Class C1FlexReport : Inherits Component
        Private _pageCount As Integer
        Public Property ReportDefinition As String
        Public Property ReportName As String = ""
        Public Property DataSource As DataSource
        Public ReadOnly Property DataSources As New DataSourceCollection
        Public ReadOnly Property Parameters As New ReportParameterCollection
        Public ReadOnly Property Fields As New FieldCollection
        Public Event GenerateCompleted As AsyncCompletedEventHandler

        ''' <summary>Field names of the recordset at the last Generate.</summary>
        Friend Property GeneratedFieldNames As String() = {}
        ''' <summary>One array of field values per record, from the last Generate.</summary>
        Friend ReadOnly Property GeneratedRows As New List(Of Object())
        ''' <summary>Raised when the generated content changes (Generate or Clear).</summary>
        Friend Event DocumentChanged As EventHandler

        Public ReadOnly Property ActualCulture As CultureInfo
            Get
                Return CultureInfo.CurrentCulture
            End Get
        End Property

        ''' <summary>Pages of the generated document: one after Generate, none before or after Clear.</summary>
        Public ReadOnly Property PageCount As Integer
            Get
                Return _pageCount
            End Get
        End Property

        ''' <summary>Reads every record of DataSource.Recordset into rows of field values.</summary>
        Public Sub Generate()
            Build()
            RaiseEvent GenerateCompleted(Me, New AsyncCompletedEventArgs(Nothing, False, Nothing))
        End Sub

        ''' <summary>Builds the rows now and reports GenerateCompleted later through the caller's message loop.</summary>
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
            GeneratedRows.Clear()
            GeneratedFieldNames = {}
            Dim rs As IC1FlexReportRecordset = If(DataSource Is Nothing, Nothing, TryCast(DataSource.Recordset, IC1FlexReportRecordset))
            If rs IsNot Nothing Then
                GeneratedFieldNames = If(rs.GetFieldNames, {})
                rs.MoveFirst()
                Do While Not rs.EOF
                    Dim row(GeneratedFieldNames.Length - 1) As Object
                    For i As Integer = 0 To row.Length - 1
                        row(i) = rs.GetFieldValue(i)
                    Next
                    GeneratedRows.Add(row)
                    Dim before As Integer = rs.GetBookmark
                    rs.MoveNext()
                    If rs.GetBookmark = before Then Exit Do
                Loop
            End If
            _pageCount = 1
            RaiseEvent DocumentChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Drops the generated content.</summary>
        Public Sub Clear()
            GeneratedRows.Clear()
            GeneratedFieldNames = {}
            _pageCount = 0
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
