' Adds settable fields to a line item: source, concept name, an abstract flag, and positive, zero
' and negative labels. Each setter raises a property-changed notification only when the value
' actually changes. Both constructors let the base line item parse its state from an XElement
' first. They then seed the concept name from the local name of the resolved concept, so that
' concept must be resolvable in the statement's instance when the object is built.
Imports clXBRL
Imports libCommon
Imports libInstance.moduleInstance
Imports System.Xml.Linq
Imports Humanizer
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread
Imports libEdgar

Public Class classEditLineItem
    Inherits classLineItem
    Private _source As enumSource
    ''' <summary>
    ''' Like every setter in this class, it compares with the stored value and notifies only on a
    ''' real change, so assigning the same value twice raises one notification.
    ''' </summary>
    Public Property source As enumSource
        Get
            Return _source
        End Get
        Set(value As enumSource)
            If Me._source <> value Then
                _source = value
                notifyPropertyChanged("source")
            End If
        End Set
    End Property

    Private _conceptName As String
    Public Property conceptName As String
        Get
            Return Me._conceptName
        End Get
        Set(value As String)
            If Me._conceptName <> value Then
                Me._conceptName = value
                notifyPropertyChanged("conceptName")
            End If
        End Set
    End Property

    Private _isAbstract As Integer
    ''' <summary>
    ''' Held as an Integer, whereas classLineItem reads the concept's isAbstract as a Boolean.
    ''' </summary>
    Public Property isAbstract As Integer
        Get
            Return Me._isAbstract
        End Get
        Set(value As Integer)
            If Me._isAbstract <> value Then
                Me._isAbstract = value
                notifyPropertyChanged("isAbstract")
            End If
        End Set
    End Property

    Private _positiveZeroNegativeLabels As Boolean
    Public Property positiveZeroNegativeLabels As Boolean
        Get
            Return Me._positiveZeroNegativeLabels
        End Get
        Set(value As Boolean)
            If Me._positiveZeroNegativeLabels <> value Then
                Me._positiveZeroNegativeLabels = value
                notifyPropertyChanged("positiveZeroNegativeLabels")
            End If
        End Set
    End Property

    Private _labelDefault As String
    Public Property labelDefault As String
        Get
            Return Me._labelDefault
        End Get
        Set(value As String)
            If Me._labelDefault <> value Then
                Me._labelDefault = value
                notifyPropertyChanged("labelDefault")
            End If
        End Set
    End Property

    Private _labelZero As String
    Public Property labelZero As String
        Get
            Return Me._labelZero
        End Get
        Set(value As String)
            If Me._labelZero <> value Then
                Me._labelZero = value
                notifyPropertyChanged("labelZero")
            End If
        End Set
    End Property

    Private _labelNegative As String
    Public Property labelNegative As String
        Get
            Return Me._labelNegative
        End Get
        Set(value As String)
            If Me._labelNegative <> value Then
                Me._labelNegative = value
                notifyPropertyChanged("labelNegative")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The base constructor sets the statement and parses the element first, which resolves
    ''' xbrlName; only after that can the inherited concept lookup succeed. The concept name is
    ''' written to the field directly, so construction raises no change notification.
    ''' </summary>
    Public Sub New(statement As classStatements.classStatement, xElement As XElement)
        MyBase.New(statement, xElement)
        Me._conceptName = concept.xbrlName.localName
    End Sub
    ''' <summary>
    ''' Copies by reading the source's xElement, which builds a fresh element, so the new item
    ''' parses its own state rather than sharing one element with the source.
    ''' </summary>
    Public Sub New(lineItem As classLineItem)
        MyBase.New(lineItem.statement, lineItem.xElement)
        Me._conceptName = concept.xbrlName.localName
    End Sub

End Class
