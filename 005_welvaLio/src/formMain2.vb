<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class formMain2
    Inherits C1.Win.Ribbon.C1RibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'C1Ribbon

    'C1SuperTooltip

    'EraContext
    Friend WithEvents rbTooltips As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' Each control field is Friend and WithEvents, so other code in the same assembly can reach it
    ''' through the form. Any Handles clause that names a field is rebound when the field is given a
    ''' new object, and detached when it is set to Nothing.
    ''' </summary>
    Friend WithEvents rmTheme As C1.Win.Ribbon.RibbonMenu
    ''' <summary>
    ''' The sheet style menu is a field apart from the theme menu above it, and each raises its own
    ''' events, so a handler written for one does not fire for the other.
    ''' </summary>
    Friend WithEvents rmSheetStyle As C1.Win.Ribbon.RibbonMenu
    ''' <summary>
    ''' Like the decimals buttons, the grid line toggles are separate controls. Declaring them here
    ''' does not keep their pressed states consistent.
    ''' </summary>
    Friend WithEvents rtbWsShowGridLinesBoth As C1.Win.Ribbon.RibbonToggleButton
    ''' <summary>
    ''' Horizontal, vertical and none complete the four grid line options. Each is its own field and
    ''' object, so code that reads the current grid line choice has to test all four.
    ''' </summary>
    Friend WithEvents rtbWsShowGridLinesHorizontal As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbWsShowGridLinesVertical As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbWsShowGridLinesNone As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator14 As C1.Win.Ribbon.RibbonSeparator
    ''' <summary>
    ''' Alternating rows is a toggle, so its pressed state stays after a click, unlike the optimize
    ''' and recalculate buttons below, which have no pressed state of their own.
    ''' </summary>
    Friend WithEvents rtbWsAlternatingRows As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator4 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbWsOptimize As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbWsRecalculateAll As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbHelp As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' The quick access toolbar is a RibbonQat, a different type from the RibbonToolBar fields
    ''' declared further down, so one cannot be assigned to a field of the other's type.
    ''' </summary>
    Friend WithEvents qatMain As C1.Win.Ribbon.RibbonQat
    Friend WithEvents rtFinancials As C1.Win.Ribbon.RibbonTab
    Friend WithEvents rgEntity As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents rbEntity As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbContacts As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' sbSend and rbSend are two distinct objects of different types, so a Handles clause on one
    ''' does not cover clicks on the other.
    ''' </summary>
    Friend WithEvents sbSend As C1.Win.Ribbon.RibbonSplitButton
    Friend WithEvents rbSend As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator2 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbSendLog As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbSendSettings As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsbEras As C1.Win.Ribbon.RibbonSplitButton
    ''' <summary>
    ''' These buttons share their names with the cEras commands in the context menu, but they are
    ''' different objects. The ribbon and the menu raise separate events, so a change to one does
    ''' not reach the other.
    ''' </summary>
    Friend WithEvents rbErasNewEraIn As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' The root era buttons for up and down are separate fields, so any command shared by both
    ''' directions has to be wired to each of them.
    ''' </summary>
    Friend WithEvents rbErasNewRootEraUp As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbErasNewRootEraDown As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbEraEdit As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbEraDelete As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsPeriod0 As C1.Win.Ribbon.RibbonSeparator
    ''' <summary>
    ''' Terse titles is the only toggle among the era commands, so its pressed state persists
    ''' between clicks, while the width, show and hide buttons beside it act once per click.
    ''' </summary>
    Friend WithEvents rtbErasTitlesTerse As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rbErasOptimizeWidth As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbErasShow As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbErasHide As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsbNotes As C1.Win.Ribbon.RibbonSplitButton
    Friend WithEvents rbNewNote As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbRemoveNote As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsNotes0 As C1.Win.Ribbon.RibbonSeparator
    ''' <summary>
    ''' The note indicator toggle also keeps a pressed state, while showing and hiding all notes are
    ''' two plain buttons rather than one toggle, so the ribbon stores no state for them.
    ''' </summary>
    Friend WithEvents rtbNoteIndicatorVisible As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rbShowAllNotes As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbHideAllNotes As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rgFinancials As C1.Win.Ribbon.RibbonGroup
    ''' <summary>
    ''' rmStatements and rmStatementsNew are both menus, but each is a field in its own right, so
    ''' its items and events are separate from those of the other.
    ''' </summary>
    Friend WithEvents rmStatements As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rsStatements As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rmStatementsNew As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rbStatementsRemove As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' The declaration order of the edit mode split button and the line item buttons does not
    ''' decide where they appear on the ribbon; that comes from the collections the items are added
    ''' to.
    ''' </summary>
    Friend WithEvents rsbFinancialsEditMode As C1.Win.Ribbon.RibbonSplitButton
    Friend WithEvents rbLineItemNew As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbLineItemEdit As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsLineItem0 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbLineItemRemove As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rgLineItems As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents rtbTop As C1.Win.Ribbon.RibbonToolBar
    ''' <summary>
    ''' Font name and font size are each followed by a default button, a plain button with no state,
    ''' so the two kinds of control raise different events.
    ''' </summary>
    Friend WithEvents rfcbFontName As C1.Win.Ribbon.RibbonFontComboBox
    Friend WithEvents rbDefaultFontName As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rcbFontSize As C1.Win.Ribbon.RibbonComboBox
    Friend WithEvents rbDefaultFontSize As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' The four font style toggles are independent of one another, and nothing here ties them
    ''' together, so any mix of bold, underline, italic and strikeout can be pressed at once.
    ''' </summary>
    Friend WithEvents rtbFontBold As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbFontUnderline As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbFontItalic As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbFontStrikeout As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbBottom As C1.Win.Ribbon.RibbonToolBar
    Friend WithEvents rbRangeGroup As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rsConcepts04 As C1.Win.Ribbon.RibbonSeparator
    ''' <summary>
    ''' Horizontal alignment has three toggles and vertical alignment three more. As separate fields
    ''' they do not exclude one another by themselves.
    ''' </summary>
    Friend WithEvents rtbAlignHLeft As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbAlignHCenter As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbAlignHRight As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rsConcepts05 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rtbAlignVTop As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbAlignVMiddle As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbAlignVBottom As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rsConcepts06 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rtbShowCurrencySign As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rmLines As C1.Win.Ribbon.RibbonMenu
    ''' <summary>
    ''' The nine line toggles have names that pair two digits from 0 to 2 in every combination. Each
    ''' is its own field, so code that handles them must name all nine.
    ''' </summary>
    Friend WithEvents rtbLines00 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines01 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines02 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines10 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines20 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines11 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines12 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines21 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rtbLines22 As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rsConcepts07 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rtbInvisible As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rsConcepts08 As C1.Win.Ribbon.RibbonSeparator
    ''' <summary>
    ''' Backcolor and forecolor are separate color pickers, each holding its own color and raising
    ''' its own events.
    ''' </summary>
    Friend WithEvents rcpBackcolor As C1.Win.Ribbon.RibbonColorPicker
    Friend WithEvents rcpForecolor As C1.Win.Ribbon.RibbonColorPicker
    Friend WithEvents rtContracts As C1.Win.Ribbon.RibbonTab
    Friend WithEvents rgContracts As C1.Win.Ribbon.RibbonGroup
    ''' <summary>
    ''' RibbonSeparatorJobs0 and RibbonSeparator131 keep designer-style names, unlike the short
    ''' prefixed names around them. Renaming a WithEvents field also means renaming every Handles
    ''' clause that refers to it.
    ''' </summary>
    Friend WithEvents RibbonSeparatorJobs0 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbContractClose As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbContractReopen As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator131 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbContractsImport As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbContractsList As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rtDisclosures As C1.Win.Ribbon.RibbonTab
    Friend WithEvents rgDisclosures As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents rmDisclosures As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rbDisclosureNew As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbDisclosureEdit As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbDisclosureRemove As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rtReports As C1.Win.Ribbon.RibbonTab
    Friend WithEvents rgReports As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents rmReports As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rmReportNew As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rbReportEdit As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbReportRemove As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator3 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents rbReportSnapshot As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rmReportExport As C1.Win.Ribbon.RibbonMenu
    ''' <summary>
    ''' The reports gallery is a RibbonGallery, a different type from the reports menu above it, so
    ''' items in the menu and items in the gallery are separate collections.
    ''' </summary>
    Friend WithEvents rglReports As C1.Win.Ribbon.RibbonGallery
    Friend WithEvents RibbonTopToolBar1 As C1.Win.Ribbon.RibbonTopToolBar
    ''' <summary>
    ''' The minimize button belongs with the top tool bar field, apart from the tabs and groups.
    ''' </summary>
    Friend WithEvents rbRibbonMinimize As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' Enter adjust is the only toggle among the contract fields, while close, reopen, import and
    ''' list are plain buttons.
    ''' </summary>
    Friend WithEvents rtbContractsEnterAdjust As C1.Win.Ribbon.RibbonToggleButton
    ''' <summary>
    ''' The contracts menu and its new, edit and delete buttons are objects apart from the close and
    ''' reopen buttons, so each one needs its own handler.
    ''' </summary>
    Friend WithEvents rmContracts As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rbContractNew As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbContractEdit As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbContractDelete As C1.Win.Ribbon.RibbonButton

    ''' <summary>
    ''' Unlike the controls, this field is Private and has no WithEvents. No Handles clause can bind
    ''' to its events, and no other class in the assembly can reach it through the form.
    ''' </summary>
    Private instance As libInstance.classInstance
    ''' <summary>
    ''' Same as the field above: Private and without WithEvents, so any handlers for its events must
    ''' be attached with AddHandler.
    ''' </summary>
    Private wbContracts As libInstance.classWbContracts
End Class
