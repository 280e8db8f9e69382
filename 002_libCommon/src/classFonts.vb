' Holds two named groups of fonts, one for display and one for print. Each group has a body, a
' tooltip and six heading fonts, all derived from a family and a body size. A group raises
' fontsChanged when setFonts or the xElement setter rebuilds it. The owning classFonts listens to
' both groups and re-raises the event as displayFontsChanged, printFontsChanged or
' otherFontsChanged, depending on the group's type string. The whole set round-trips through an
' XElement named fonts in applicationNamespace, with one child per group. When there is no input
' or reading fails, display falls back to the system default font and print to Times New Roman 9.
Imports System.Xml.Linq

Public Class classFonts
    ''' <summary>
    ''' The xElement getter does not write this flag, so it is lost on an XML round trip. It only
    ''' affects equality and hashing, and changing it raises printFontsChanged.
    ''' </summary>
    Private myCustomPrintFonts As Boolean
    Public fontGroupDisplay As classFontGroup
    Public fontGroupPrint As classFontGroup

    Public Event displayFontsChanged As EventHandler(Of classFontGroup)
    Public Event printFontsChanged As EventHandler(Of classFontGroup)
    Public Event otherFontsChanged As EventHandler(Of classFontGroup)

    Public Enum enumType
        display
        printer
    End Enum

    ''' <summary>
    ''' Holds a family name plus eight fonts. The type string is also the XML element name, and it
    ''' decides which outer event a change is routed to.
    ''' </summary>
    Public Class classFontGroup
        Private applicationFonts As classFonts
        Public type As String
        ''' <summary>
        ''' Assigning this or any font property below calls fontChanged, not fontsChanged, so the
        ''' outer events fire only through setFonts or the xElement setter.
        ''' </summary>
        Public Property fontFamily As String
            Get
                Return myFontFamily
            End Get
            Set(value As String)
                myFontFamily = value
                fontChanged()
            End Set
        End Property
        Private myFontFamily As String
        Public Property body As Font
            Get
                Return myBody
            End Get
            Set(value As Font)
                myBody = value
                fontChanged()
            End Set
        End Property
        Private myBody As Font
        Public Property tooltip As Font
            Get
                Return myTooltip
            End Get
            Set(value As Font)
                myTooltip = value
                fontChanged()
            End Set
        End Property
        Private myTooltip As Font
        Public Property h1 As Font
            Get
                Return myH1
            End Get
            Set(value As Font)
                myH1 = value
                fontChanged()
            End Set
        End Property
        Private myH1 As Font
        Public Property h2 As Font
            Get
                Return myH2
            End Get
            Set(value As Font)
                myH2 = value
                fontChanged()
            End Set
        End Property
        Private myH2 As Font
        Public Property h3 As Font
            Get
                Return myH3
            End Get
            Set(value As Font)
                myH3 = value
                fontChanged()
            End Set
        End Property
        Private myH3 As Font
        Public Property h4 As Font
            Get
                Return myH4
            End Get
            Set(value As Font)
                myH4 = value
                fontChanged()
            End Set
        End Property
        Private myH4 As Font
        Public Property h5 As Font
            Get
                Return myH5
            End Get
            Set(value As Font)
                myH5 = value
                fontChanged()
            End Set
        End Property
        Private myH5 As Font
        Public Property h6 As Font
            Get
                Return myH6
            End Get
            Set(value As Font)
                myH6 = value
                fontChanged()
            End Set
        End Property
        Private myH6 As Font
        Public Event fontsChanged As EventHandler(Of EventArgs)
        ''' <summary>
        ''' Loads defaults from SystemFonts.DefaultFont. The fontsChanged raised here reaches no
        ''' one, because initialize attaches its handler only after this constructor returns.
        ''' </summary>
        Public Sub New(ByVal applicationFonts As classFonts, ByVal type As String)
            Me.applicationFonts = applicationFonts
            Me.type = type
            loadDefaults()
        End Sub
        ''' <summary>
        ''' The type and the fonts come from the element. myFontFamily stays unset because the
        ''' element carries no family name.
        ''' </summary>
        Public Sub New(ByVal applicationFonts As classFonts, ByVal xElement As XElement)
            Me.applicationFonts = applicationFonts
            Me.xElement = xElement
        End Sub
        ''' <summary>
        ''' Copies by a round trip through xElement, so the clone gets new Font objects and the same
        ''' type, but no fontFamily value.
        ''' </summary>
        Public Function clone() As classFontGroup
            Return New classFontGroup(applicationFonts, xElement)
        End Function
        Private Sub fontChanged()
        End Sub
        Public Property xElement As XElement
            Get
                ' The element is named applicationNamespace plus type, for example display, with
                ' one child per font built by xmlGetFontXElement.
                Dim _xElement As New XElement(applicationNamespace + type)
                _xElement.Add(xmlGetFontXElement("body", body))
                _xElement.Add(xmlGetFontXElement("tooltip", tooltip))
                _xElement.Add(xmlGetFontXElement("h1", h1))
                _xElement.Add(xmlGetFontXElement("h2", h2))
                _xElement.Add(xmlGetFontXElement("h3", h3))
                _xElement.Add(xmlGetFontXElement("h4", h4))
                _xElement.Add(xmlGetFontXElement("h5", h5))
                _xElement.Add(xmlGetFontXElement("h6", h6))
                Return _xElement
            End Get
            Set(value As XElement)
                'we assume here that the xelement is the type, i.e. display or print
                type = value.Name.LocalName
                ' Each font is read on its own, with SystemFonts.DefaultFont passed as the
                ' fallback. A Nothing value has already thrown at value.Name, before any field
                ' changed.
                myBody = xmlGetElementFont(value.Element("body"), SystemFonts.DefaultFont)
                myTooltip = xmlGetElementFont(value.Element("tooltip"), SystemFonts.DefaultFont)
                myH1 = xmlGetElementFont(value.Element("h1"), SystemFonts.DefaultFont)
                myH2 = xmlGetElementFont(value.Element("h2"), SystemFonts.DefaultFont)
                myH3 = xmlGetElementFont(value.Element("h3"), SystemFonts.DefaultFont)
                myH4 = xmlGetElementFont(value.Element("h4"), SystemFonts.DefaultFont)
                myH5 = xmlGetElementFont(value.Element("h5"), SystemFonts.DefaultFont)
                myH6 = xmlGetElementFont(value.Element("h6"), SystemFonts.DefaultFont)
                ' Raised once, after all eight fields are replaced.
                RaiseEvent fontsChanged(Me, EventArgs.Empty)
            End Set
        End Property
        ''' <summary>
        ''' Uses the family and size of SystemFonts.DefaultFont, with the styles that setFonts
        ''' applies.
        ''' </summary>
        Public Sub loadDefaults()
            setFonts(SystemFonts.DefaultFont.FontFamily.Name, SystemFonts.DefaultFont.Size)
        End Sub
        Public Sub loadDefaults(ByVal fontFamily As String, ByVal bodyFontSize As Single)
            setFonts(fontFamily, bodyFontSize)
        End Sub
        Public Sub loadDefaults(ByVal font As Font)
            setFonts(font.FontFamily.Name, font.Size)
        End Sub
        ''' <summary>
        ''' Every font is rebuilt from the body size, using the heading ratios browsers use by
        ''' default for h1 to h6. With 9 points, h1 gets 18, h2 13.5, h3 10.53, h4 9 bold, h5 and
        ''' the regular tooltip 7.47, and h6 6.03.
        ''' </summary>
        Public Sub setFonts(ByVal newFontFamily As String, ByVal bodyFontSize As Single)
            myFontFamily = newFontFamily
            myBody = New Font(newFontFamily, bodyFontSize)
            myTooltip = New Font(newFontFamily, bodyFontSize * 0.83F, FontStyle.Regular)

            myH1 = New Font(newFontFamily, bodyFontSize * 2, FontStyle.Bold)
            myH2 = New Font(newFontFamily, bodyFontSize * 1.5F, FontStyle.Bold)
            myH3 = New Font(newFontFamily, bodyFontSize * 1.17F, FontStyle.Bold)
            myH4 = New Font(newFontFamily, bodyFontSize, FontStyle.Bold)
            myH5 = New Font(newFontFamily, bodyFontSize * 0.83F, FontStyle.Bold)
            myH6 = New Font(newFontFamily, bodyFontSize * 0.67F, FontStyle.Bold)
            ' Raised once, after all fonts are replaced, so listeners see a complete group.
            RaiseEvent fontsChanged(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Compares the eight fonts pairwise through objectsEqual; fontFamily and type play no
        ''' part. obj is expected to be a classFontGroup.
        ''' </summary>
        Public Overrides Function equals(obj As Object) As Boolean
            Dim oFontGroup As classFontGroup = obj

            Equals = True
            If Not objectsEqual(Me.body, oFontGroup.body) Then Return False
            If Not objectsEqual(Me.tooltip, oFontGroup.tooltip) Then Return False
            If Not objectsEqual(Me.h1, oFontGroup.h1) Then Return False
            If Not objectsEqual(Me.h2, oFontGroup.h2) Then Return False
            If Not objectsEqual(Me.h3, oFontGroup.h3) Then Return False
            If Not objectsEqual(Me.h4, oFontGroup.h4) Then Return False
            If Not objectsEqual(Me.h5, oFontGroup.h5) Then Return False
            If Not objectsEqual(Me.h6, oFontGroup.h6) Then Return False
        End Function
        Public Overrides Function GetHashCode() As Integer
            ' XORs the hashes of the same eight fonts that equals compares, so groups that are
            ' equal hash alike.
            Return objectHashCode(Me.body) Xor _
                objectHashCode(Me.tooltip) Xor _
                objectHashCode(Me.h1) Xor _
                objectHashCode(Me.h2) Xor _
                objectHashCode(Me.h3) Xor _
                objectHashCode(Me.h4) Xor _
                objectHashCode(Me.h5) Xor _
                objectHashCode(Me.h6)
        End Function
    End Class

    ''' <summary>
    ''' An empty string loads the defaults. Any other string goes to XElement.Parse, whose
    ''' exceptions are not caught here, and the parsed element then passes through the xElement
    ''' setter, which falls back to defaults on failure.
    ''' </summary>
    Public Sub New(Optional ByVal newFonts As String = "")
        initialize()
        If newFonts <> "" Then
            xElement = XElement.Parse(newFonts)
        Else
            fontGroupDisplay.loadDefaults()
            fontGroupPrint.loadDefaults("Times New Roman", 9)
        End If
    End Sub
    ''' <summary>
    ''' A Nothing element, or one lacking either group, ends in the setter's defaults.
    ''' </summary>
    Public Sub New(ByVal xElement As XElement)
        initialize()
        Me.xElement = xElement
    End Sub
    ''' <summary>
    ''' A Nothing element gives a default set, or Nothing when loadDefaultsOnError is False.
    ''' </summary>
    Public Shared Shadows Function [get](ByVal xElement As XElement, Optional ByVal loadDefaultsOnError As Boolean = True) As classFonts
        [get] = Nothing
        If IsNothing(xElement) Then
            If loadDefaultsOnError Then [get] = New classFonts()
        Else
            [get] = New classFonts(xElement)
        End If
    End Function
    ''' <summary>
    ''' The group constructors have already loaded defaults before these handlers exist, so only
    ''' later changes reach _fontsChanged.
    ''' </summary>
    Private Sub initialize()
        fontGroupDisplay = New classFontGroup(Me, "display")
        fontGroupPrint = New classFontGroup(Me, "print")
        AddHandler fontGroupDisplay.fontsChanged, AddressOf _fontsChanged
        AddHandler fontGroupPrint.fontsChanged, AddressOf _fontsChanged
    End Sub

    ''' <summary>
    ''' Routes by the sender's type string. A group read from an element whose local name is neither
    ''' display nor print raises otherFontsChanged.
    ''' </summary>
    Private Sub _fontsChanged(sender As Object, e As EventArgs)
        Dim _f As classFontGroup = sender
        Select Case _f.type
            Case "display"
                RaiseEvent displayFontsChanged(Me, _f)
            Case "print"
                RaiseEvent printFontsChanged(Me, _f)
            Case Else
                RaiseEvent otherFontsChanged(Me, _f)
        End Select
    End Sub

    Public Property customPrintFonts As Boolean
        Get
            Return myCustomPrintFonts
        End Get
        Set(value As Boolean)
            ' Raised only on an actual change, and always passes the print group.
            If myCustomPrintFonts <> value Then
                myCustomPrintFonts = value
                RaiseEvent printFontsChanged(Me, fontGroupPrint)
            End If
        End Set
    End Property
    Public Property xElement As XElement
        Get
            ' The element contains only the two groups.
            Dim _xElement As New XElement(applicationNamespace + "fonts")
            _xElement.Add(fontGroupDisplay.xElement)
            _xElement.Add(fontGroupPrint.xElement)
            Return _xElement
        End Get
        Set(value As XElement)
            ' A missing display or print child reaches the group setter as Nothing and throws
            ' there. The catch then resets both groups, including a display group that was already
            ' read.
            Try
                fontGroupDisplay.xElement = value.Element(applicationNamespace + "display")
                fontGroupPrint.xElement = value.Element(applicationNamespace + "print")
            Catch ex As Exception
                fontGroupDisplay.loadDefaults()
                fontGroupPrint.loadDefaults("Times New Roman", 9)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Compares customPrintFonts and both groups; obj is expected to be a classFonts.
    ''' </summary>
    Public Overrides Function equals(obj As Object) As Boolean
        Dim oFonts As classFonts = obj
        With Me
            If Me.customPrintFonts Then
                Equals = Me.customPrintFonts = oFonts.customPrintFonts AndAlso Me.fontGroupDisplay.equals(oFonts.fontGroupDisplay) AndAlso Me.fontGroupPrint.equals(oFonts.fontGroupPrint)
            Else
                Equals = Me.customPrintFonts = oFonts.customPrintFonts AndAlso Me.fontGroupDisplay.equals(oFonts.fontGroupDisplay) AndAlso Me.fontGroupPrint.equals(oFonts.fontGroupPrint)
            End If
        End With
    End Function
    Public Overrides Function GetHashCode() As Integer
        With Me
            If Me.customPrintFonts Then
                ' When customPrintFonts is False, the display group is left out of the hash.
                ' Objects that are equal under equals still hash alike, because they share every
                ' hashed part.
                GetHashCode = Me.customPrintFonts.GetHashCode Xor Me.fontGroupDisplay.GetHashCode Xor Me.fontGroupPrint.GetHashCode
            Else
                GetHashCode = Me.customPrintFonts.GetHashCode Xor Me.fontGroupPrint.GetHashCode
            End If
        End With
    End Function
End Class
