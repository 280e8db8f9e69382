' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: FarPoint.PDF and FarPoint.Win (borders, alignments, ISerializeSupport).
Namespace FarPoint.PDF
    Public Class PdfGraphics
    End Class
End Namespace

Namespace FarPoint.Win
    Public Enum ButtonTextAlign
        TextBottomPictTop
        TextTopPictBottom
        TextLeftPictRight
        TextRightPictLeft
    End Enum

    Public Enum DropDownOptions
        Style = 0
        NoButton = 1
    End Enum

    Public Enum HorizontalAlignment
        Left
        Center
        Right
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
        Bottom
    End Enum

    Public Enum VisualStyles
        Auto
        [On]
        Off
    End Enum

    Public Enum TextOrientation
        TextHorizontal
        TextVertical
        TextRotateCustom
    End Enum

    Public Interface ISerializeSupport
        Function Serialize(w As System.Xml.XmlTextWriter) As Boolean
        Function Deserialize(r As System.Xml.XmlNodeReader) As Boolean
    End Interface

    Public Class ComplexBorderSide
        ''' <summary>
        ''' The compound array and dash pattern are accepted but not kept in this stub, so a side
        ''' holds only visibility, colour, width and dash style; Spread's ComplexBorderSide keeps
        ''' them for compound and custom-dash lines.
        ''' </summary>
        Public Sub New(visible As Boolean, color As Color, width As Integer, dashStyle As Drawing2D.DashStyle, compoundArray As Single(), Optional dashPattern As Single() = Nothing)
            Me.Visible = visible : Me.Color = color : Me.Width = width : Me.DashStyle = dashStyle
        End Sub
        Public Property Visible As Boolean
        Public Property Color As Color
        Public Property Width As Integer
        Public Property DashStyle As Drawing2D.DashStyle
    End Class

    Public Class ComplexBorder
        Public Sub New(left As ComplexBorderSide, top As ComplexBorderSide, right As ComplexBorderSide, bottom As ComplexBorderSide)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Property Left As ComplexBorderSide
        Public Property Top As ComplexBorderSide
        Public Property Right As ComplexBorderSide
        Public Property Bottom As ComplexBorderSide
    End Class

    Public Class LineBorder
        Public Sub New(color As Color, thickness As Integer, left As Boolean, top As Boolean, right As Boolean, bottom As Boolean)
            Me.Color = color : Me.Thickness = thickness : Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Property Color As Color
        Public Property Thickness As Integer
        Public Property Left As Boolean
        Public Property Top As Boolean
        Public Property Right As Boolean
        Public Property Bottom As Boolean
    End Class
End Namespace
