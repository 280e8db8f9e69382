''' <summary>
''' Check button element that re-raises the base hover enter and leave notifications as its own
''' events after the base handling has run, and resizes itself whenever setImage assigns an image.
''' </summary>
Public Class classButtonElement : Inherits C1.Framework.CheckButtonElement
    Public Event enterHover As EventHandler(Of EventArgs)
    Public Event leaveHover As EventHandler(Of EventArgs)

    Public Sub New()
        Me.Style = New C1.Framework.Style
        Style.Padding = New C1.Framework.Thickness(0, 0, 0, 0)
    End Sub

    Public Overrides Sub OnMouseEnterHover(e As EventArgs)
        MyBase.OnMouseEnterHover(e)
        RaiseEvent enterHover(Me, e)
    End Sub

    Public Overrides Sub OnMouseLeaveHover(e As EventArgs)
        MyBase.OnMouseLeaveHover(e)
        RaiseEvent leaveHover(Me, e)
    End Sub

    Sub setImage(i As Image)
        MyBase.Image = i
        refreshSize()
    End Sub

    Private Sub refreshSize()
        Dim s As New Size(0, 0)

        If MyBase.Image IsNot Nothing Then
            s = MyBase.Image.Size
        End If

        ' Width is the image width plus twice the tiny item spacing in pixels, and height is the
        ' image height. With no image the element is only the padding wide and zero high.
        Dim padding As Integer = twipsToPixels(defaultItemTinySpacingInTwips * 2)
        MyBase.Size = New Size(s.Width + padding, s.Height)
    End Sub
End Class
