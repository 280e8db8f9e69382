' Stand-in for ComponentOne Themes for WinForms, namespace C1.Win.C1Themes (not the vendor's code), written from
' this project's calls: the shared application theme with its ApplicationThemeChanged event, the list of theme
' names, per-control themes of a C1ThemeController, and C1Theme look-ups by theme path. No vendor palettes are
' shipped: each theme name has a small palette of its own (bar, groups, cells, headers, selection, grid), and a
' path answers with the palette colour of its role; the ribbon and status bar stand-ins paint with the same palette.
' Also the brush decoding used by moduleThemes.
Imports System.ComponentModel

Namespace C1.Win.C1Themes

    Public Class ThemeEventArgs : Inherits EventArgs
        Public ReadOnly Property ThemeName As String
        Public Sub New(themeName As String)
            Me.ThemeName = themeName
        End Sub
    End Class

    Public Delegate Sub ApplicationThemeEventHandler(e As ThemeEventArgs)

    ''' <summary>The colours of one theme, by role.</summary>
    Friend Class ThemePalette
        Friend Bar, BarText, Group, GroupText, Window, Text, Alternate, Fixed, Selection, Accent, Grid, Empty As Color

        Friend Sub New(bar As Integer, barText As Integer, group As Integer, groupText As Integer, window As Integer, text As Integer,
                       alternate As Integer, fixed As Integer, selection As Integer, accent As Integer, grid As Integer, empty As Integer)
            Me.Bar = c(bar) : Me.BarText = c(barText) : Me.Group = c(group) : Me.GroupText = c(groupText)
            Me.Window = c(window) : Me.Text = c(text) : Me.Alternate = c(alternate) : Me.Fixed = c(fixed)
            Me.Selection = c(selection) : Me.Accent = c(accent) : Me.Grid = c(grid) : Me.Empty = c(empty)
        End Sub

        Private Shared Function c(rgb As Integer) As Color
            Return Color.FromArgb(255, Color.FromArgb(rgb))
        End Function

        ''' <summary>Half way between two colours (disabled text).</summary>
        Friend Shared Function Blend(a As Color, b As Color) As Color
            Return Color.FromArgb((CInt(a.R) + b.R) \ 2, (CInt(a.G) + b.G) \ 2, (CInt(a.B) + b.B) \ 2)
        End Function

        ''' <summary>The palette colour of the role a theme path names, or Color.Empty for a path without a role.</summary>
        Friend Function ColorOf(path As String) As Color
            Dim p As String = If(path, "").ToLowerInvariant
            Dim fore As Boolean = p.EndsWith("forecolor") OrElse p.EndsWith("textcolor") OrElse p.EndsWith("glyphcolor") OrElse
                                  p.EndsWith("arrowcolor") OrElse p.EndsWith("imagerecolor") OrElse p.EndsWith("menutext")
            Dim border As Boolean = p.Contains("border")
            If p.Contains("disabled") Then Return Blend(If(p.Contains("c1ribbon\statusbar"), BarText, Text), If(p.Contains("c1ribbon\statusbar"), Bar, Window))
            If p.Contains("c1ribbon") Then
                If p.Contains("\tabs\hot\") Then Return If(fore, BarText, Selection)
                If p.Contains("\tabs\") OrElse p.Contains("\statusbar\") Then Return If(fore, BarText, Bar)
                If border Then Return Grid
                Return If(fore, GroupText, Group)
            End If
            If p.Contains("c1dockingtab") Then
                If p.Contains("\selected\") Then Return If(fore, Text, Window)
                Return If(fore, BarText, Bar)
            End If
            If p.Contains("c1splitcontainer") Then Return Bar
            If p.Contains("scrollbar") Then
                If border Then Return Grid
                If fore Then Return BarText
                Return If(p.Contains("\hot") OrElse p.Contains("\hover"), Selection, Bar)
            End If
            If p.Contains("selected") OrElse p.Contains("highlight") OrElse p.Contains("pressed") OrElse p.Contains("\hot") Then
                If fore Then Return Text
                Return If(border, Accent, Selection)
            End If
            If border OrElse p.Contains("grid\styles\normal\border") Then Return Grid
            If p.Contains("\fixed\") Then Return If(fore, Text, Fixed)
            If p.Contains("\alternate\") Then Return If(fore, Text, Alternate)
            If p.Contains("\emptyarea\") Then Return If(fore, Text, Empty)
            If p.Contains("clickable\default") Then Return If(fore, BarText, Bar)
            If p.Contains("\normal\") OrElse p.Contains("\frozen\") OrElse p.Contains("c1treeview") Then Return If(fore, Text, Window)
            Return Color.Empty
        End Function
    End Class

    ''' <summary>A named theme. Look-ups by path answer with the theme palette's colour for the path's role.</summary>
    Public Class C1Theme
        Public ReadOnly Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        ''' <summary>The palette colour of the path; for a path without a role, the caller's default, and with none a
        ''' neutral system colour chosen by the path's last parts.</summary>
        Public Function GetColor(path As String, defaultColor As Color) As Color
            Dim themed As Color = C1ThemeController.PaletteOf(Name).ColorOf(path)
            If Not themed.IsEmpty Then Return themed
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
        ' Palettes by theme name: bar, bar text, group area, group text, cell, cell text, alternate row, header,
        ' selection, accent, grid line, empty area (RGB).
        Private Shared ReadOnly palettes As New Dictionary(Of String, ThemePalette)(StringComparer.OrdinalIgnoreCase) From {
            {"Office2010Black", New ThemePalette(&H4F4F4F, &HFFFFFF, &HD8D8D8, &H1E1E1E, &HFFFFFF, &H0, &HECECEC, &HDADADA, &HFFE7A2, &HFFB700, &H969696, &H6E6E6E)},
            {"Office2010Blue", New ThemePalette(&HCFDDEE, &H1E395B, &HEEF3FA, &H15428B, &HFFFFFF, &H0, &HE9F0F9, &HDDE8F5, &HFFE7A2, &HFFB700, &H9EB6CE, &HABBAD0)},
            {"Office2010Silver", New ThemePalette(&HE9EDF1, &H3B3B3B, &HF8F9FA, &H3B3B3B, &HFFFFFF, &H0, &HF1F3F5, &HE8EBEF, &HFFE7A2, &HFFB700, &HBCC2C9, &HC7CCD2)},
            {"Office2016Black", New ThemePalette(&H262626, &HF0F0F0, &H444444, &HF0F0F0, &H363636, &HE6E6E6, &H424242, &H505050, &H1F4E79, &H0078D7, &H646464, &H262626)},
            {"Office2016Colorful", New ThemePalette(&H2B579A, &HFFFFFF, &HF1F1F1, &H444444, &HFFFFFF, &H0, &HEDF3FA, &HE6E6E6, &HC5DCF7, &H2B579A, &HD4D4D4, &HC6C6C6)},
            {"Office2016White", New ThemePalette(&HFFFFFF, &H444444, &HFFFFFF, &H444444, &HFFFFFF, &H0, &HF5F5F5, &HF0F0F0, &HCDE6F7, &H0078D7, &HDADADA, &HE6E6E6)},
            {"Office365White", New ThemePalette(&HF3F2F1, &H323130, &HFFFFFF, &H323130, &HFFFFFF, &H0, &HF3F9FD, &HEDEBE9, &HC7E0F4, &H0078D4, &HE1DFDD, &HE1DFDD)},
            {"Material", New ThemePalette(&H3F51B5, &HFFFFFF, &HFAFAFA, &H212121, &HFFFFFF, &H212121, &HE8EAF6, &HC5CAE9, &HFFECB3, &HFF4081, &HE0E0E0, &HEEEEEE)},
            {"MaterialDark", New ThemePalette(&H212121, &HFFFFFF, &H303030, &HE0E0E0, &H303030, &HE0E0E0, &H3A3A3A, &H424242, &H00695C, &H009688, &H505050, &H212121)},
            {"VS2013Blue", New ThemePalette(&H293955, &HFFFFFF, &HCFD6E5, &H1E1E1E, &HFFFFFF, &H0, &HECF0F8, &HCFD6E5, &HFFF29D, &HE5C365, &HB4BED2, &HBCC7D8)},
            {"VS2013Dark", New ThemePalette(&H2D2D30, &HF1F1F1, &H2D2D30, &HF1F1F1, &H252526, &HF1F1F1, &H333337, &H3E3E42, &H264F78, &H007ACC, &H3F3F46, &H1E1E1E)},
            {"VS2013Light", New ThemePalette(&HEEEEF2, &H1E1E1E, &HF5F5F7, &H1E1E1E, &HFFFFFF, &H0, &HF5F5F8, &HE7E8EC, &HC9DEF5, &H007ACC, &HCCCEDB, &HDCDDE4)}}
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

        ''' <summary>Palette of a theme name; an unknown name or "(none)" has the Office2010Blue palette.</summary>
        Friend Shared Function PaletteOf(themeName As String) As ThemePalette
            Dim p As ThemePalette = Nothing
            If themeName IsNot Nothing AndAlso palettes.TryGetValue(themeName, p) Then Return p
            Return palettes("Office2010Blue")
        End Function

        ''' <summary>Palette of the application theme (the ribbon and status bar paint with it).</summary>
        Friend Shared ReadOnly Property CurrentPalette As ThemePalette
            Get
                Return PaletteOf(_applicationTheme)
            End Get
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
