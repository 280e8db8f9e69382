' Stand-in for ComponentOne Themes for WinForms, namespace C1.Win.C1Themes (not the vendor's code), written from
' this project's calls: the shared application theme with its ApplicationThemeChanged event, the list of theme
' names, per-control themes of a C1ThemeController, and C1Theme look-ups by theme path that answer with the
' caller's default (no vendor palettes are shipped), plus the brush decoding used by moduleThemes.
Imports System.ComponentModel

Namespace C1.Win.C1Themes

    Public Class ThemeEventArgs : Inherits EventArgs
        Public ReadOnly Property ThemeName As String
        Public Sub New(themeName As String)
            Me.ThemeName = themeName
        End Sub
    End Class

    Public Delegate Sub ApplicationThemeEventHandler(e As ThemeEventArgs)

    ''' <summary>A named theme. Look-ups by path return the given default.</summary>
    Public Class C1Theme
        Public ReadOnly Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        ''' <summary>The caller's default; with none, a neutral system colour chosen by the path's last parts.</summary>
        Public Function GetColor(path As String, defaultColor As Color) As Color
            If Not defaultColor.IsEmpty Then Return defaultColor
            Dim p As String = If(path, "").ToLowerInvariant
            Dim selected As Boolean = p.Contains("highlight") OrElse p.Contains("selected")
            If p.EndsWith("forecolor") OrElse p.EndsWith("arrowcolor") Then Return If(selected, SystemColors.HighlightText, SystemColors.ControlText)
            If p.Contains("border") OrElse p.Contains("grid") Then Return If(selected, SystemColors.Highlight, SystemColors.ControlDark)
            If selected Then Return Color.FromArgb(204, 232, 255)
            If p.Contains("normal") OrElse p.Contains("alternate") Then Return SystemColors.Window
            If p.Contains("emptyarea") Then Return SystemColors.AppWorkspace
            Return SystemColors.Control
        End Function
        ''' <summary>Encoded background brush at path; Nothing when the theme has none.</summary>
        Public Function GetBackgroundBrushStr(path As String) As String
            Return Nothing
        End Function
        Public Function GetInt(path As String, defaultValue As Integer) As Integer
            Return defaultValue
        End Function
        ''' <summary>Records this theme as the theme of control and of all controls inside it.</summary>
        Public Sub ApplyThemeToControlTree(control As Control)
            If control Is Nothing Then Exit Sub
            C1ThemeController.controlThemes.Remove(control)
            C1ThemeController.controlThemes.Add(control, Name)
            For Each c As Control In control.Controls
                ApplyThemeToControlTree(c)
            Next
        End Sub
    End Class

    Public Class C1ThemeController : Inherits Component
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private Shared ReadOnly themeNames As String() = {"Office2010Black", "Office2010Blue", "Office2010Silver",
            "Office2016Black", "Office2016Colorful", "Office2016White", "Office365White", "Material", "MaterialDark",
            "VS2013Blue", "VS2013Dark", "VS2013Light"}
        Private Shared _applicationTheme As String = ""
        Friend Shared ReadOnly controlThemes As New Runtime.CompilerServices.ConditionalWeakTable(Of Control, String)

        Public Shared Event ApplicationThemeChanged As ApplicationThemeEventHandler

        ''' <summary>Theme of the whole application; setting a different name raises ApplicationThemeChanged.</summary>
        Public Shared Property ApplicationTheme As String
            Get
                Return _applicationTheme
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = _applicationTheme Then Exit Property
                _applicationTheme = value
                RaiseEvent ApplicationThemeChanged(New ThemeEventArgs(value))
            End Set
        End Property

        Public Shared Function GetThemes() As String()
            Return CType(themeNames.Clone, String())
        End Function

        ''' <summary>The theme of that name, or Nothing when there is no such theme.</summary>
        Public Shared Function GetThemeByName(themeName As String, registeredOnly As Boolean) As C1Theme
            If themeName Is Nothing OrElse Not themeNames.Contains(themeName, StringComparer.OrdinalIgnoreCase) Then Return Nothing
            Return New C1Theme(themeNames.First(Function(n) String.Equals(n, themeName, StringComparison.OrdinalIgnoreCase)))
        End Function

        ''' <summary>Default theme of the controls this controller themes.</summary>
        Public Property Theme As String = ""

        Public Sub SetTheme(control As Object, themeName As String)
            Dim c As Control = TryCast(control, Control)
            If c Is Nothing Then Exit Sub
            controlThemes.Remove(c)
            controlThemes.Add(c, themeName)
        End Sub
    End Class

    ''' <summary>Brush decoded from a theme string.</summary>
    Public MustInherit Class ThemeBrushBase
        Public MustOverride Function GetBrush(rect As Rectangle) As Brush

        ''' <summary>Decodes "#RRGGBB", "#AARRGGBB", "r,g,b" or a colour name into a solid brush.</summary>
        Public Shared Function TryDecodeFromString(s As String, ByRef brush As ThemeBrushBase) As Boolean
            brush = Nothing
            If String.IsNullOrWhiteSpace(s) Then Return False
            s = s.Trim
            Try
                Dim c As Color
                If s.StartsWith("#") Then
                    Dim v As Integer = Convert.ToInt32(s.Substring(1), 16)
                    c = If(s.Length = 7, Color.FromArgb(255, Color.FromArgb(v)), Color.FromArgb(v))
                ElseIf s.Contains(",") Then
                    Dim p As String() = s.Split(","c)
                    If p.Length <> 3 Then Return False
                    c = Color.FromArgb(CInt(p(0)), CInt(p(1)), CInt(p(2)))
                Else
                    c = Color.FromName(s)
                    If Not c.IsKnownColor Then Return False
                End If
                brush = New ThemeSolidBrush With {.Color = c}
                Return True
            Catch ex As FormatException
                Return False
            Catch ex As ArgumentException
                Return False
            End Try
        End Function
    End Class

    Public Class ThemeSolidBrush : Inherits ThemeBrushBase
        Public Property Color As Color
        Public Overrides Function GetBrush(rect As Rectangle) As Brush
            Return New SolidBrush(Color)
        End Function
    End Class
End Namespace
