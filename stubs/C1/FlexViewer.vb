' Stand-in for ComponentOne FlexViewer, namespace C1.Win.FlexViewer (not the vendor's code), written from this
' project's calls: a viewer control with its own ribbon (named tabs, groups and items the project hides, shows
' or re-images), status bar, the RibbonElements/RibbonGroups shortcuts and an inner pane named "_fvp" with
' custom cursors. The pane shows the DocumentSource report's parameters and generated rows as text.
Imports C1.Win.Ribbon
Imports C1.Win.FlexReport

Namespace C1.Win.FlexViewer

    Public Class FlexViewerCursors
        Public Property HandHover As Cursor
        Public Property HandGrab As Cursor
    End Class

    ''' <summary>Document area of the viewer: lists the report parameters, then a table of the generated rows.</summary>
    Public Class C1FlexViewerPane : Inherits Panel
        Public ReadOnly Property CustomCursors As New FlexViewerCursors
        Friend Property Report As C1FlexReport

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

        ''' <summary>Text lines of the page: title, parameters, then one tab-separated line per row.</summary>
        Friend Function PageLines() As List(Of String())
            Dim lines As New List(Of String())
            If Report Is Nothing Then Return lines
            lines.Add({Report.ReportName})
            For Each p As ReportParameter In Report.Parameters
                lines.Add({p.Name & ": " & Convert.ToString(p.Value, Report.ActualCulture)})
            Next
            lines.Add({""})
            If Report.GeneratedFieldNames.Length > 0 Then lines.Add(Report.GeneratedFieldNames)
            For Each r As Object() In Report.GeneratedRows
                lines.Add(r.Select(Function(v) Convert.ToString(v, Report.ActualCulture)).ToArray)
            Next
            Return lines
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lines As List(Of String()) = PageLines()
            If lines.Count = 0 Then Exit Sub
            Dim g As Graphics = e.Graphics
            Dim lineHeight As Integer = Font.Height + 2
            Dim colWidth As Integer = 120
            Dim cols As Integer = lines.Max(Function(l) l.Length)
            Dim page As New Rectangle(20, 20, Math.Max(600, cols * colWidth + 40), lines.Count * lineHeight + 40)
            AutoScrollMinSize = New Size(page.Right + 20, page.Bottom + 20)
            page.Offset(AutoScrollPosition)
            g.FillRectangle(Brushes.White, page)
            g.DrawRectangle(Pens.Gray, page)
            Dim y As Integer = page.Top + 20
            For Each l As String() In lines
                Dim x As Integer = page.Left + 20
                For Each cell As String In l
                    Dim w As Integer = If(l.Length = 1, page.Width - 40, colWidth)
                    TextRenderer.DrawText(g, cell, Font, New Rectangle(x, y, w - 4, lineHeight), Color.Black,
                                          TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine)
                    x += w
                Next
                y += lineHeight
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
            Dim home As New RibbonTab With {.Name = "_homeTab", .Text = "Home"}
            home.Groups.Add(toolsGroup)
            home.Groups.Add(viewGroup)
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
                pane.Report = TryCast(value, C1FlexReport)
                If pane.Report IsNot Nothing Then AddHandler pane.Report.DocumentChanged, AddressOf documentChanged
                documentChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub documentChanged(sender As Object, e As EventArgs)
            Dim pages As Integer = If(pane.Report Is Nothing, 0, pane.Report.PageCount)
            StatusBar.LeftPaneItems("_pageCountLabel").Text = If(pages > 0, "Page 1 of " & pages, "")
            pane.AutoScrollPosition = Point.Empty
            pane.Invalidate()
        End Sub
    End Class
End Namespace
