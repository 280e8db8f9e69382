' My.Resources of welvaLio: the svg images the windows read (missing art: each entry is the blank placeholder blank.svg).
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("welvaLio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property svgAlignHorizontalCenter() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignHorizontalCenter"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgAlignHorizontalLeft() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignHorizontalLeft"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgAlignHorizontalRight() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignHorizontalRight"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgAlignVerticalBottom() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignVerticalBottom"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgAlignVerticalCenter() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignVerticalCenter"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgAlignVerticalTop() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgAlignVerticalTop"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgBlank() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgBlank"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculateAdjust() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgCalculateAdjust"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculateEdit() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgCalculateEdit"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCancel() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgCancel"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgClose() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgClose"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgContracts() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgContracts"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCurrencySign() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgCurrencySign"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgDecimalsFormattingActual() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgDecimalsFormattingActual"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgDecimalsFormattingRounded() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgDecimalsFormattingRounded"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgDecimalsFormattingShortened() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgDecimalsFormattingShortened"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgDisclosures() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgDisclosures"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgEdit() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgEdit"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgEntity() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgEntity"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgExport() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgExport"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFact() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFact"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFile() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFile"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFileClose() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFileClose"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFileNew() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFileNew"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFileOpen() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFileOpen"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFileSave() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFileSave"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFileSaveAs() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFileSaveAs"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFinancials() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFinancials"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFontBold() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFontBold"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFontItalic() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFontItalic"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFontStrikeout() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFontStrikeout"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFontUnderline() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgFontUnderline"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgForecolor() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgForecolor"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgHelp() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgHelp"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgHighlight() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgHighlight"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgHome() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgHome"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgImport() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgImport"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgInsertAfter() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgInsertAfter"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgInsertBefore() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgInsertBefore"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgInsertIn() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgInsertIn"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgInvisible() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgInvisible"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgLineItems() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgLineItems"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgList() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgList"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgNew() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgNew"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgNoteIndicator() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgNoteIndicator"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgNotesShow() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgNotesShow"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOk() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgOk"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOptimize() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgOptimize"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOptimizeWidth() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgOptimizeWidth"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPeriodTypeDuration() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgPeriodTypeDuration"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPrint() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgPrint"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRangeGroupAdd() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRangeGroupAdd"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRefresh() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRefresh"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRelationships() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRelationships"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRemove() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRemove"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgReopen() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgReopen"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgReports() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgReports"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRibbonMaximize() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRibbonMaximize"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRibbonMinimize() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgRibbonMinimize"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSecurity() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSecurity"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSelected() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSelected"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSend() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSend"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSendLog() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSendLog"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSettings() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSettings"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSnapshot() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgSnapshot"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgTaxonomy() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgTaxonomy"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgTheme() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgTheme"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgToolTip() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgToolTip"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgUndo() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgUndo"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgUser() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgUser"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgVisible() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgVisible"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWait() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWait"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWarning() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWarning"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWeb() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWeb"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookAlternatingRows() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookAlternatingRows"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookGridLinesBoth() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookGridLinesBoth"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookGridLinesHorizontal() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookGridLinesHorizontal"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookGridLinesNone() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookGridLinesNone"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookGridLinesVertical() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookGridLinesVertical"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookSettings() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWorkbookSettings"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWsRecalculate() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgWsRecalculate"), Byte())
            End Get
        End Property

        Friend ReadOnly Property svgZoom() As Byte()
            Get
                Return CType(ResourceManager.GetObject("svgZoom"), Byte())
            End Get
        End Property

    End Module
End Namespace
