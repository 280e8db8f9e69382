' Stand-in for ComponentOne FlexViewer, namespace C1.Win.FlexViewer (not the vendor's code), written from this
' project's calls: a viewer control with its own ribbon (named tabs, groups and items the project hides, shows
' or re-images), status bar, the RibbonElements/RibbonGroups shortcuts and an inner pane named "_fvp" with
' custom cursors. The pane draws the current page of the DocumentSource report (C1FlexReport stand-in): its headings,
' column headers, rows (grey bar shading), totals and group titles; the navigation group turns the pages.
Imports C1.Win.Ribbon
Imports C1.Win.FlexReport

Namespace C1.Win.FlexViewer

    ''' <summary>
    ''' The viewer routes every page change through showPage, which clamps the index to the report's
    ''' page range, updates the status label, resets scrolling and repaints, so the Integer.MaxValue
    ''' passed by Last lands on the final page. Setting DocumentSource moves the DocumentChanged
    ''' subscription to the new report and goes back to the first page. Each paint measures column
    ''' widths over all pages, so columns keep one width as pages turn, and sizes the sheet and
    ''' scroll area from the current page only. Unlike the library viewer, this stub has no zoom, no
    ''' page layout modes and no outline or thumbnail panels, and it draws the page at screen size.
    ''' </summary>
    Public Class FlexViewerCursors
        Public Property HandHover As Cursor
        Public Property HandGrab As Cursor
    End Class

    ''' <summary>Document area of the viewer: the current page of the DocumentSource report, drawn as a sheet.</summary>
    Public Class C1FlexViewerPane : Inherits Panel
        Public ReadOnly Property CustomCursors As New FlexViewerCursors
        Friend Property Report As C1FlexReport
        ''' <summary>Zero-based page shown.</summary>
        Friend Property PageIndex As Integer

        Public Sub New()
            Name = "_fvp"
            Dock = DockStyle.Fill
            AutoScroll = True
            DoubleBuffered = True
            BackColor = SystemColors.AppWorkspace
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            If CustomCursors.HandHover IsNot Nothing Then Cursor = CustomCursors.HandHover
        End Sub
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If CustomCursors.HandGrab IsNot Nothing Then Cursor = CustomCursors.HandGrab
        End Sub
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If CustomCursors.HandHover IsNot Nothing Then Cursor = CustomCursors.HandHover
        End Sub

        Private Const flags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter
        Private Const wrapFlags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.Bottom

        ''' <summary>Width of each detail column over all pages: its widest value, total or header word.</summary>
        Private Function columnWidths(g As Graphics) As Integer()
            Dim lines = Report.Pages.SelectMany(Function(p) p.Lines).Where(Function(l) l.Kind = ReportLineKind.Row OrElse l.Kind = ReportLineKind.Total OrElse l.Kind = ReportLineKind.ColumnHeader).ToList
            Dim n As Integer = If(lines.Count = 0, 0, lines.Max(Function(l) l.Cells.Length))
            Dim widths(n - 1) As Integer
            For Each l In lines
                For i As Integer = 0 To l.Cells.Length - 1
                    Dim parts As String() = If(l.Kind = ReportLineKind.ColumnHeader, l.Cells(i).Split(" "c), {l.Cells(i)})
                    For Each part In parts
                        widths(i) = Math.Max(widths(i), TextRenderer.MeasureText(g, part, l.Font, Size.Empty, flags).Width + 16)
                    Next
                Next
            Next
            Return widths.Select(Function(w) Math.Max(w, 64)).ToArray
        End Function

        Private Function lineHeight(g As Graphics, l As ReportLine, widths As Integer()) As Integer
            If l.Kind = ReportLineKind.ColumnHeader Then
                Dim h As Integer = 0
                For i As Integer = 0 To l.Cells.Length - 1
                    h = Math.Max(h, TextRenderer.MeasureText(g, l.Cells(i), l.Font, New Size(widths(i) - 8, 0), wrapFlags).Height)
                Next
                Return h + 6
            End If
            Return l.Font.Height + If(l.Kind = ReportLineKind.Blank, 0, 6)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Report Is Nothing OrElse Report.PageCount = 0 Then Exit Sub
            Dim g As Graphics = e.Graphics
            Dim page As ReportPage = Report.Pages(Math.Min(PageIndex, Report.PageCount - 1))
            Dim widths As Integer() = columnWidths(g)
            Dim tableWidth As Integer = widths.Sum
            Dim headingWidth As Integer = page.Lines.Where(Function(l) l.Kind = ReportLineKind.Heading).Select(Function(l) TextRenderer.MeasureText(g, l.Cells(0), l.Font).Width).DefaultIfEmpty(0).Max
            Dim margin As Integer = 48
            Dim sheet As New Rectangle(20, 20, Math.Max(tableWidth, headingWidth) + 2 * margin, page.Lines.Sum(Function(l) lineHeight(g, l, widths)) + 2 * margin)
            AutoScrollMinSize = New Size(sheet.Right + 20, sheet.Bottom + 20)
            sheet.Offset(AutoScrollPosition)
            g.FillRectangle(Brushes.White, sheet)
            g.DrawRectangle(Pens.Gray, sheet)
            Dim left As Integer = sheet.Left + margin
            Dim y As Integer = sheet.Top + margin
            For Each l As ReportLine In page.Lines
                Dim h As Integer = lineHeight(g, l, widths)
                Select Case l.Kind
                    Case ReportLineKind.Heading, ReportLineKind.GroupTitle
                        Dim a As TextFormatFlags = If(l.Align(0) = HorizontalAlignment.Right, TextFormatFlags.Right, If(l.Align(0) = HorizontalAlignment.Center, TextFormatFlags.HorizontalCenter, TextFormatFlags.Left))
                        TextRenderer.DrawText(g, l.Cells(0), l.Font, New Rectangle(left, y, sheet.Width - 2 * margin, h), Color.Black, flags Or a)
                    Case ReportLineKind.Band
                        Dim x As Integer = left, col As Integer = 0
                        For i As Integer = 0 To l.Cells.Length - 1
                            Dim w As Integer = widths.Skip(col).Take(l.Spans(i)).Sum
                            TextRenderer.DrawText(g, l.Cells(i), l.Font, New Rectangle(x + 4, y, w - 8, h), Color.Black, flags Or TextFormatFlags.HorizontalCenter)
                            If l.Cells(i) <> "" Then g.DrawLine(Pens.Black, x + 6, y + h - 2, x + w - 6, y + h - 2)
                            x += w : col += l.Spans(i)
                        Next
                    Case ReportLineKind.ColumnHeader, ReportLineKind.Row, ReportLineKind.Total
                        If Not l.Shade.IsEmpty Then
                            Using b As New SolidBrush(l.Shade) : g.FillRectangle(b, left, y, tableWidth, h) : End Using
                        End If
                        Dim x As Integer = left
                        For i As Integer = 0 To l.Cells.Length - 1
                            Dim cell As New Rectangle(x + 4, y, widths(i) - 8, h)
                            If l.Kind = ReportLineKind.ColumnHeader Then
                                TextRenderer.DrawText(g, l.Cells(i), l.Font, New Rectangle(cell.X, y, cell.Width, h - 4), Color.Black, wrapFlags)
                                g.DrawLine(Pens.Black, cell.Left + 2, y + h - 1, cell.Right - 2, y + h - 1)
                            Else
                                TextRenderer.DrawText(g, l.Cells(i), l.Font, cell, Color.Black, flags Or If(l.Align(i) = HorizontalAlignment.Right, TextFormatFlags.Right, TextFormatFlags.Left))
                                If l.Kind = ReportLineKind.Total AndAlso i > 0 AndAlso l.Cells(i) <> "" Then
                                    g.DrawLine(Pens.Black, cell.Left + 2, y, cell.Right, y)
                                    g.DrawLine(Pens.Black, cell.Left + 2, y + h - 3, cell.Right, y + h - 3)
                                    g.DrawLine(Pens.Black, cell.Left + 2, y + h - 1, cell.Right, y + h - 1)
                                End If
                            End If
                            x += widths(i)
                        Next
                End Select
                y += h
            Next
        End Sub
    End Class

    Public Class FlexViewerRibbonGroup
        Public ReadOnly Property RibbonGroup As RibbonGroup
        Friend Sub New(g As RibbonGroup)
            RibbonGroup = g
        End Sub
    End Class

    Public Class FlexViewerRibbonGroups
        Public ReadOnly Property Tools As FlexViewerRibbonGroup
        Public ReadOnly Property View As FlexViewerRibbonGroup
        Public ReadOnly Property Pages As FlexViewerRibbonGroup
        Public ReadOnly Property Zoom As FlexViewerRibbonGroup
        Friend Sub New(tools As RibbonGroup, view As RibbonGroup, pages As RibbonGroup, zoom As RibbonGroup)
            Me.Tools = New FlexViewerRibbonGroup(tools)
            Me.View = New FlexViewerRibbonGroup(view)
            Me.Pages = New FlexViewerRibbonGroup(pages)
            Me.Zoom = New FlexViewerRibbonGroup(zoom)
        End Sub
    End Class

    ''' <summary>Shortcuts to viewer ribbon items by function.</summary>
    Public Class FlexViewerRibbonElements
        Public Property Refresh As RibbonItem
        Public Property StopLoading As RibbonItem
        Public Property Parameters As RibbonItem
        Public Property Outlines As RibbonItem
        Public Property Thumbnails As RibbonItem
        Public Property ZoomLevel As RibbonItem
        Public Property FindTextTool As RibbonItem
    End Class

    Public Class C1FlexViewer : Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private _documentSource As Object
        Private ReadOnly pane As New C1FlexViewerPane
        Public ReadOnly Property Ribbon As New Global.C1.Win.Ribbon.C1Ribbon
        Public ReadOnly Property StatusBar As New C1StatusBar
        Public ReadOnly Property RibbonElements As New FlexViewerRibbonElements
        Public ReadOnly Property RibbonGroups As FlexViewerRibbonGroups

        ''' <summary>
        ''' These colours are only stored: nothing in this stub paints an outline, parameter or
        ''' thumbnail panel with them, whereas the library viewer applies them to those panels.
        ''' </summary>
        Public Property OutlineAreaBackColor As Color
        Public Property OutlineBackColorHot As Color
        Public Property OutlineBackColorHotSelected As Color
        Public Property OutlineBackColorNormal As Color
        Public Property OutlineBackColorSelected As Color
        Public Property OutlineButtonBackColorHot As Color
        Public Property OutlineButtonBackColorNormal As Color
        Public Property OutlineButtonBackColorPressed As Color
        Public Property OutlineButtonBorderColorHot As Color
        Public Property OutlineButtonBorderColorNormal As Color
        Public Property OutlineButtonBorderColorPressed As Color
        Public Property OutlineButtonForeColorHot As Color
        Public Property OutlineButtonForeColorNormal As Color
        Public Property OutlineButtonForeColorPressed As Color
        Public Property OutlineForeColorHot As Color
        Public Property OutlineForeColorHotSelected As Color
        Public Property OutlineForeColorNormal As Color
        Public Property OutlineForeColorSelected As Color
        Public Property OutlineLineColor As Color
        Public Property ParamHeaderBackColor As Color
        Public Property ParamHeaderForeColor As Color
        Public Property SplitterColor As Color
        Public Property ThumbBackColorHot As Color
        Public Property ThumbBackColorPressed As Color
        Public Property ThumbBackColorSelected As Color

        Public Sub New()
            Dim toolsGroup As RibbonGroup = NewGroup("_toolsGroup", "Tools", New RibbonButton With {.Name = "_printButton", .Text = "Print"},
                New RibbonButton With {.Name = "_exportButton", .Text = "Export"}, New RibbonButton With {.Name = "_findTextButton", .Text = "Find"},
                New RibbonButton With {.Name = "_handToolButton", .Text = "Hand Tool"}, New RibbonButton With {.Name = "_selectToolButton", .Text = "Text Select"})
            Dim viewGroup As RibbonGroup = NewGroup("_viewGroup", "View", New RibbonButton With {.Name = "_outlineButton", .Text = "Outline"},
                New RibbonButton With {.Name = "_thumbnailsButton", .Text = "Thumbnails"}, New RibbonButton With {.Name = "_parametersButton", .Text = "Parameters"},
                New RibbonButton With {.Name = "_paginatedButton", .Text = "Paginated"})
            Dim pagesGroup As RibbonGroup = NewGroup("_pageSetupGroup", "Page Setup", New RibbonToggleButton With {.Name = "_portraitButton", .Text = "Portrait", .ToggleGroupName = "_orientation", .Pressed = True},
                New RibbonToggleButton With {.Name = "_landscapeButton", .Text = "Landscape", .ToggleGroupName = "_orientation"},
                New RibbonButton With {.Name = "_pageSetupButton", .Text = "Page Setup"})
            Dim zoomGroup As RibbonGroup = NewGroup("_zoomGroup", "Zoom", New RibbonButton With {.Name = "_zoomLevelButton", .Text = "Zoom"},
                New RibbonSeparator With {.Name = "_zoomGroupSeparator1"}, New RibbonButton With {.Name = "_zoom100Button", .Text = "100%"})
            Dim navigationGroup As RibbonGroup = NewGroup("_navigationGroup", "Navigation", New RibbonButton With {.Name = "_firstPageButton", .Text = "First"},
                New RibbonButton With {.Name = "_previousPageButton", .Text = "Previous"}, New RibbonButton With {.Name = "_nextPageButton", .Text = "Next"},
                New RibbonButton With {.Name = "_lastPageButton", .Text = "Last"})
            ' Only the four navigation buttons get handlers in this stub; Print, Export, Find, the
            ' view, page setup and zoom buttons and the status bar layout buttons do nothing when
            ' clicked, while the library viewer acts on them.
            AddHandler navigationGroup.Items("_firstPageButton").Click, Sub() showPage(0)
            AddHandler navigationGroup.Items("_previousPageButton").Click, Sub() showPage(pane.PageIndex - 1)
            AddHandler navigationGroup.Items("_nextPageButton").Click, Sub() showPage(pane.PageIndex + 1)
            AddHandler navigationGroup.Items("_lastPageButton").Click, Sub() showPage(Integer.MaxValue)
            Dim home As New RibbonTab With {.Name = "_homeTab", .Text = "Home"}
            home.Groups.Add(toolsGroup)
            home.Groups.Add(viewGroup)
            home.Groups.Add(navigationGroup)
            home.Groups.Add(pagesGroup)
            home.Groups.Add(zoomGroup)
            Ribbon.Tabs.Add(home)
            Dim refresh As New RibbonButton With {.Name = "_refreshButton", .Text = "Refresh"}
            Dim stopLoading As New RibbonButton With {.Name = "_stopButton", .Text = "Stop"}
            Dim minimize As New RibbonButton With {.Name = "_tbMinimizeRibbonButton", .Text = "Minimize", .ToolTip = "Minimize the Ribbon"}
            Dim expand As New RibbonButton With {.Name = "_tbExpandRibbonButton", .Text = "Expand", .ToolTip = "Expand the Ribbon", .Visible = False}
            AddHandler minimize.Click, Sub() Ribbon.Minimized = True
            AddHandler expand.Click, Sub() Ribbon.Minimized = False
            AddHandler Ribbon.MinimizedChanged, Sub()
                                                    minimize.Visible = Not Ribbon.Minimized
                                                    expand.Visible = Ribbon.Minimized
                                                End Sub
            Ribbon.TopToolBarHolder = New RibbonTopToolBar With {.Name = "_topToolBar"}
            For Each i As RibbonItem In {refresh, stopLoading, minimize, expand}
                Ribbon.TopToolBarHolder.Items.Add(i)
            Next
            RibbonGroups = New FlexViewerRibbonGroups(toolsGroup, viewGroup, pagesGroup, zoomGroup)
            With RibbonElements
                .Refresh = refresh
                .StopLoading = stopLoading
                .Parameters = viewGroup.Items("_parametersButton")
                .Outlines = viewGroup.Items("_outlineButton")
                .Thumbnails = viewGroup.Items("_thumbnailsButton")
                .ZoomLevel = zoomGroup.Items("_zoomLevelButton")
                .FindTextTool = toolsGroup.Items("_findTextButton")
            End With
            StatusBar.LeftPaneItems.Add(New RibbonLabel With {.Name = "_pageCountLabel"})
            StatusBar.RightPaneItems.Add(New RibbonButton With {.Name = "_singlePageButton", .Text = "Single Page"})
            StatusBar.RightPaneItems.Add(New RibbonButton With {.Name = "_continuousViewButton", .Text = "Continuous"})
            StatusBar.RightPaneItems.Add(New RibbonButton With {.Name = "_twoPagesButton", .Text = "Two Pages"})
            StatusBar.RightPaneItems.Add(New RibbonButton With {.Name = "_twoPagesContinuousButton", .Text = "Two Pages Continuous"})
            StatusBar.RightPaneItems.Add(New RibbonSeparator With {.Name = "_sbZoomSeparator"})
            Controls.Add(pane)
            Controls.Add(StatusBar)
            Controls.Add(Ribbon)
        End Sub

        Private Shared Function NewGroup(name As String, text As String, ParamArray items As RibbonItem()) As RibbonGroup
            Dim g As New RibbonGroup With {.Name = name, .Text = text}
            For Each i As RibbonItem In items
                g.Items.Add(i)
            Next
            Return g
        End Function

        ''' <summary>The document shown: a C1FlexReport (its generated rows and parameters).</summary>
        Public Property DocumentSource As Object
            Get
                Return _documentSource
            End Get
            Set(value As Object)
                If pane.Report IsNot Nothing Then RemoveHandler pane.Report.DocumentChanged, AddressOf documentChanged
                _documentSource = value
                ' A source that is not a C1FlexReport leaves Report as Nothing, so the pane stays
                ' blank and the page label empty; the library viewer can also show other document
                ' sources, such as PDF documents.
                pane.Report = TryCast(value, C1FlexReport)
                If pane.Report IsNot Nothing Then AddHandler pane.Report.DocumentChanged, AddressOf documentChanged
                documentChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub documentChanged(sender As Object, e As EventArgs)
            showPage(0)
        End Sub

        Private Sub showPage(index As Integer)
            Dim pages As Integer = If(pane.Report Is Nothing, 0, pane.Report.PageCount)
            pane.PageIndex = Math.Max(0, Math.Min(index, pages - 1))
            StatusBar.LeftPaneItems("_pageCountLabel").Text = If(pages > 0, "Page " & (pane.PageIndex + 1) & " of " & pages, "")
            pane.AutoScrollPosition = Point.Empty
            pane.Invalidate()
        End Sub
    End Class
End Namespace
