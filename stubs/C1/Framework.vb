' Stand-in for ComponentOne C1.Framework (not the vendor's code), written from this project's calls:
' icon sets of ribbon items (C1BitmapIcon/C1PathIcon/C1CompositeIcon in IconSet), the AutoSizeElement flags and
' the light element model (Element, RowPanel, CheckButtonElement, Style, Thickness) used by classButtonElement
' and the tree view helpers.
Namespace C1.Framework

    <Flags>
    Public Enum AutoSizeElement
        None = 0
        Width = 1
        Height = 2
        Both = 3
    End Enum

    Public Enum ShowAsMonochrome
        [False] = 0
        [True] = 1
        Auto = 2
    End Enum

    ''' <summary>Base of the icons kept in an IconSet: a key, a pixel size and a colour.</summary>
    Public MustInherit Class C1Icon
        Public Property Key As String
        Public Property Size As Size
        Public Property Color As Color = Color.Transparent
        ''' <summary>Image drawn for this icon, or Nothing when the icon has no bitmap.</summary>
        Public Overridable Function GetImage() As Image
            Return Nothing
        End Function
    End Class

    Public Class C1BitmapIcon : Inherits C1Icon
        Public Property Source As Image
        Public Property ShowAsMonochrome As ShowAsMonochrome = ShowAsMonochrome.Auto
        Public Property ImageKey As String
        Public Property ImageIndex As Integer = -1

        Public Sub New()
        End Sub
        Public Sub New(key As String, size As Size, color As Color, source As Image)
            Me.Key = key : Me.Size = size : Me.Color = color : Me.Source = source
        End Sub
        Public Sub New(key As String, size As Size, color As Color, imageKey As String, imageIndex As Integer)
            Me.Key = key : Me.Size = size : Me.Color = color : Me.ImageKey = imageKey : Me.ImageIndex = imageIndex
        End Sub
        Public Overrides Function GetImage() As Image
            Return Source
        End Function
    End Class

    ''' <summary>Vector icon given as SVG path data; it is kept, not drawn.</summary>
    Public Class C1PathIcon : Inherits C1Icon
        Public Property Data As String
        Public Sub New()
        End Sub
        Public Sub New(key As String, size As Size, color As Color, data As String)
            Me.Key = key : Me.Size = size : Me.Color = color : Me.Data = data
        End Sub
    End Class

    Public Class C1CompositeIcon : Inherits C1Icon
    End Class

    ''' <summary>Icons of one item, one per size.</summary>
    Public Class IconSet : Inherits System.Collections.ObjectModel.Collection(Of C1Icon)
        ''' <summary>Image of the icon whose size is nearest to the requested height.</summary>
        Public Function GetImage(height As Integer) As Image
            Dim best As Image = Nothing
            Dim bestDelta As Integer = Integer.MaxValue
            For Each i As C1Icon In Me
                Dim img As Image = i.GetImage
                If img IsNot Nothing Then
                    Dim h As Integer = If(i.Size.Height > 0, i.Size.Height, img.Height)
                    If Math.Abs(h - height) < bestDelta Then
                        best = img
                        bestDelta = Math.Abs(h - height)
                    End If
                End If
            Next
            Return best
        End Function
    End Class

    Public Structure Thickness
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
    End Structure

    Public Class Style
        Public Property Padding As Thickness
        Public Property BackBrush As Brush
        Public Property ForeColor As Color
        Public Property Width As Integer
    End Class

    Public Class Element
        Public Property Style As Style
        Public Property Size As Size
        Public Property Image As Image
        Public ReadOnly Property Children As New List(Of Element)
    End Class

    Public Class RowPanel : Inherits Element
    End Class

    ''' <summary>Check button element; its host calls the hover methods, which subclasses extend.</summary>
    Public Class CheckButtonElement : Inherits Element
        Public Overridable Sub OnMouseEnterHover(e As EventArgs)
        End Sub
        Public Overridable Sub OnMouseLeaveHover(e As EventArgs)
        End Sub
    End Class
End Namespace
