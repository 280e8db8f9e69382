' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: the enumerations of FarPoint.Win.Spread, .Model, .CellType and .DrawingSpace.
Namespace FarPoint.Win.Spread
    Public Enum ButtonDrawModes
        Always = 0
        CurrentCell = 1
        CurrentColumn = 2
        CurrentRow = 4
        AlwaysPrimaryButton = 8
        AlwaysSecondaryButton = 16
    End Enum

    Public Enum CellHorizontalAlignment
        General
        Left
        Center
        Right
        Justify
        Distributed
    End Enum

    Public Enum CellVerticalAlignment
        General
        Top
        Center
        Bottom
        Justify
        Distributed
    End Enum

    ''' <summary>
    ''' In this stub the flags define only NoHeaders and AllHeaders; FarPoint Spread's
    ''' ClipboardOptions also has RowHeaders and ColumnHeaders, which cannot be named here.
    ''' </summary>
    <Flags>
    Public Enum ClipboardOptions
        NoHeaders = 0
        AllHeaders = 3
    End Enum

    Public Enum CursorType
        [Normal]
        ColumnResize
        RowResize
        ColumnHeader
        RowHeader
        Corner
        TabStrip
        Viewport
    End Enum

    Public Enum GridLines
        None
        Horizontal
        Vertical
        Both
    End Enum

    Public Enum GridLineType
        None
        Flat
        Raised
        Lowered
    End Enum

    Public Enum GroupState
        Expanded
        Collapsed
    End Enum

    Public Enum HeaderAutoText
        Blank
        Numbers
        Letters
    End Enum

    Public Enum HitTestType
        None
        ColumnHeader
        RowHeader
        UpperLeft
        Viewport
        TabStrip
        HorizontalScrollBar
        VerticalScrollBar
        ColumnFooter
    End Enum

    Public Enum InputMapMode
        WhenFocused
        WhenAncestorOfFocused
    End Enum

    <Flags>
    Public Enum LegacyBehaviors
        None = 0
        CopyPasteCannotSplitMergedCells = 1
        CopySubtotalCollapseOutlines = 2
        FocusRenderer = 4
        MultiDiscontinuousRange = 8
        NoSparklineUngroup = 16
        StandardCutMoveRowColumn = 32
    End Enum

    Public Enum NoteIndicatorPosition
        TopRight
        TopLeft
        BottomRight
        BottomLeft
    End Enum

    Public Enum NoteStyle
        Hidden
        PopupNote
        StickyNote
        HoverShowAndFocus
    End Enum

    Public Enum OperationMode
        [Normal]
        [ReadOnly]
        RowMode
        SingleSelect
        MultiSelect
        ExtendedSelect
    End Enum

    Public Enum PreferredSizeColumnOptions
        [Default]
        IgnoreNone
    End Enum

    Public Enum PreferredSizeRowOptions
        [Default]
        IgnoreNone
    End Enum

    Public Enum ScaleMode
        [Normal]
        ZoomDpiSupport
    End Enum

    Public Enum ScrollBarPolicy
        AsNeeded
        Always
        Never
    End Enum

    Public Enum ScrollBarTrackPolicy
        Off
        Vertical
        Horizontal
        Both
    End Enum

    Public Enum SelectionStyles
        None
        SelectionColors
        SelectionRenderer
        Both
    End Enum

    Public Enum TabStripButtonPolicy
        AsNeeded
        Always
        Never
    End Enum

    Public Enum TabStripPlacement
        Bottom
        Top
        WithScrollBar
    End Enum

    Public Enum TabStripPolicy
        AsNeeded
        Always
        Never
    End Enum

    Public Enum TabStripButton
        First
        Previous
        [Next]
        Last
        NewSheet
    End Enum
End Namespace

Namespace FarPoint.Win.Spread.Model
    Public Enum ReferenceStyle
        A1
        R1C1
    End Enum

    Public Enum SheetDataModelEventType
        CellsUpdated
        RowsAdded
        RowsRemoved
        ColumnsAdded
        ColumnsRemoved
        ModelChanged
    End Enum
End Namespace

Namespace FarPoint.Win.Spread.CellType
    Public Enum EditorValue
        ItemData
        Index
        [String]
    End Enum
End Namespace

Namespace FarPoint.Win.Spread.DrawingSpace
    Public Enum Sizing
        None
        Height
        Width
        HeightAndWidth
    End Enum
End Namespace
