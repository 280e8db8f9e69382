' Reads colours, brushes and numbers from the C1 theme in use, and falls back to Office2010Blue
' when no theme is set or the lookup throws. Every reader takes an optional theme; without one, it
' resolves the theme through getApplicationTheme on each call. The background readers first try
' the theme's background brush string at a path. A solid brush gives its colour directly, two
' gradient types are parsed by hand from the string's lines, and a missing brush falls back to the
' plain theme colour at the same path.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Themes

Public Module moduleThemes
    Public Function getApplicationTheme() As C1Theme
        Dim v As String = C1ThemeController.ApplicationTheme

        Try
            ' An empty setting and the literal "(none)" both mean that no theme was chosen, so the
            ' default theme name is used.
            If String.IsNullOrEmpty(v) OrElse v = "(none)" Then
                v = "Office2010Blue"

            End If
            Return C1ThemeController.GetThemeByName(v, True)
        Catch ex As Exception
            ' Any exception from the named lookup ends in the default theme.
            Return C1ThemeController.GetThemeByName("Office2010Blue", False)
        End Try

    End Function
    Public Function getThemeBackgroundColor(path As String, Optional defaultColor As Color = Nothing, Optional theme As C1Theme = Nothing) As Color
        getThemeBackgroundColor = defaultColor
        Dim brush As ThemeBrushBase = Nothing

        If IsNothing(theme) Then theme = getApplicationTheme()
        Dim s As String = theme.GetBackgroundBrushStr(path)

        ' There is no background brush at this path, so the plain colour entry at the same path,
        ' or defaultColor, is returned instead.
        If s Is Nothing Then
            getThemeBackgroundColor = getThemeColor(path, defaultColor, theme)
            Exit Function
        End If
        ThemeBrushBase.TryDecodeFromString(s, brush)

        Dim C1SolidBrush = TryCast(brush, ThemeSolidBrush)

        If C1SolidBrush Is Nothing Then
            ' Non-solid brushes are read from their text form: the first line names the brush type
            ' and the fourth line (index 3) holds the colours.
            Dim ss() As String = s.ToString.Split(vbCr)
            If ss.Count > 0 Then
                Dim col() As String
                Select Case ss(0)
                Case "ThemeTwoColorLinearBrush"

                    ' A line such as "10,20,30" is converted implicitly into Color.FromArgb(255,
                    ' 10, 20, 30), so the result is always opaque.
                    col = ss(3).Split(",")
                    getThemeBackgroundColor = Color.FromArgb(255, col(0), col(1), col(2))
                Case "ThemeMultiColorLinearBrush"

                    ' Stops are separated by semicolons, and only the first stop is used. The text
                    ' after '#' is the colour, so "0#255,0,0;1#0,0,255" gives "255,0,0". Without a
                    ' '#', IndexOf returns -1 and the whole stop is taken.
                    Dim sss As String() = ss(3).Split(";")
                    Dim col1 = sss(0).Substring(sss(0).IndexOf("#") + 1).Split(",")
                    col = col1
                Case Else

                    ' Unknown brush types give the caller's default colour.
                    getThemeBackgroundColor = defaultColor
                    Exit Function
                End Select

                ' A single item is passed to Color.FromName as a colour name; otherwise the first
                ' three items are read as red, green and blue.
                If col.Length = 1 Then
                    getThemeBackgroundColor = Color.FromName(col(0))
                Else
                    getThemeBackgroundColor = Color.FromArgb(255, col(0), col(1), col(2))
                End If
            End If
        Else
            getThemeBackgroundColor = C1SolidBrush.Color
        End If
    End Function
    ''' <summary>
    ''' Uses the same parsing as getThemeBackgroundColor but fills two outputs. Only the
    ''' multi-colour brush can give two different colours; every other case copies backColor into
    ''' backcolor2.
    ''' </summary>
    Public Sub getThemeBackgroundColors(ByRef backColor As Color, ByRef backcolor2 As Color, path As String, Optional defaultColor As Color = Nothing, Optional theme As C1Theme = Nothing)

        Dim brush As ThemeBrushBase = Nothing

        If IsNothing(theme) Then theme = getApplicationTheme()
        Dim s As String = theme.GetBackgroundBrushStr(path)

        If s Is Nothing Then
            backColor = getThemeColor(path, defaultColor, theme)
            backcolor2 = backColor
            Exit Sub
        End If
        ThemeBrushBase.TryDecodeFromString(s, brush)

        Dim C1SolidBrush = TryCast(brush, ThemeSolidBrush)

        If C1SolidBrush Is Nothing Then
            Dim ss() As String = s.ToString.Split(vbCr)
            If ss.Count > 0 Then
                Select Case ss(0)
                Case "ThemeTwoColorLinearBrush"

                    Dim col = ss(3).Split(",")
                    backColor = Color.FromArgb(255, col(0), col(1), col(2))
                    backcolor2 = backColor
                    Exit Sub
                Case "ThemeMultiColorLinearBrush"

                    ' The second stop becomes backcolor2, so this case needs at least two
                    ' semicolon-separated stops.
                    Dim sss As String() = ss(3).Split(";")
                    Dim col1 = sss(0).Substring(sss(0).IndexOf("#") + 1)
                    Dim col2 = sss(1).Substring(sss(1).IndexOf("#") + 1)

                    Dim cols1() = col1.Split(",")
                    Dim cols2() = col2.Split(",")

                    backColor = Color.FromArgb(255, cols1(0), cols1(1), cols1(2))
                    backcolor2 = Color.FromArgb(255, cols2(0), cols2(1), cols2(2))
                    Exit Sub
                Case Else

                    backColor = defaultColor
                    backcolor2 = backColor
                    Exit Sub
                End Select


                End If
        Else

            backColor = C1SolidBrush.Color
            backcolor2 = backColor
        End If
    End Sub
    ''' <summary>
    ''' Returns the theme's own brush when it decodes and builds. Otherwise it returns a SolidBrush
    ''' of the colour from getThemeBackgroundColor.
    ''' </summary>
    Public Function getThemeBackgroundBrush(path As String, Optional defaultColor As Color = Nothing, Optional brushRectangle As Rectangle = Nothing, Optional theme As C1Theme = Nothing) As Brush
        Dim brush As ThemeBrushBase = Nothing

        If IsNothing(theme) Then theme = getApplicationTheme()
        ThemeBrushBase.TryDecodeFromString(theme.GetBackgroundBrushStr(path), brush)

        If brush Is Nothing Then
            Dim bc As Color = getThemeBackgroundColor(path, defaultColor, theme)
            getThemeBackgroundBrush = New SolidBrush(bc)
            Exit Function
        End If

        ' An omitted brushRectangle is all zeros, so a 16 by 16 area at the origin is used to
        ' build the brush.
        If brushRectangle.Width = 0 Then
            brushRectangle = New Rectangle(0, 0, 16, 16)
        End If
        getThemeBackgroundBrush = brush.GetBrush(brushRectangle)
        If getThemeBackgroundBrush Is Nothing Then
            Dim bc As Color = getThemeBackgroundColor(path, defaultColor, theme)
            getThemeBackgroundBrush = New SolidBrush(bc)
        End If
    End Function
    Public Function getThemeColor(path As String, Optional defaultColor As Color = Nothing, Optional theme As C1Theme = Nothing) As Color
        If IsNothing(theme) Then theme = getApplicationTheme()
        Return theme.GetColor(path, defaultColor)
    End Function
    Public Function getThemeByName(themeName As String) As C1Theme

        getThemeByName = C1ThemeController.GetThemeByName(themeName, False)
        ' An unknown name yields the default theme instead of Nothing.
        If getThemeByName Is Nothing Then getThemeByName = C1ThemeController.GetThemeByName("Office2010Blue", False)
    End Function
    ''' <summary>
    ''' With no theme passed, the application theme is used as getApplicationTheme gives it.
    ''' defaultValue Nothing means 0.
    ''' </summary>
    Public Function getThemeInt(path As String, Optional defaultValue As Integer = Nothing, Optional theme As C1Theme = Nothing) As Integer
        If IsNothing(theme) Then theme = getApplicationTheme()
        getThemeInt = theme.GetInt(path, defaultValue)
    End Function


    Public Sub applyThemeToControl(c As Control)
        ' Applies the current application theme to the control and to its child controls.
        getApplicationTheme().ApplyThemeToControlTree(c)
    End Sub

End Module
