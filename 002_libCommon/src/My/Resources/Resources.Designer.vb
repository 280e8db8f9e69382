Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("libCommon.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public ReadOnly Property gifWaitLarge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gifWaitLarge", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property svgAction() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAction", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignHorizontalCenter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignHorizontalCenter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignHorizontalLeft() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignHorizontalLeft", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignHorizontalRight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignHorizontalRight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignVerticalBottom() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignVerticalBottom", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignVerticalCenter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignVerticalCenter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAlignVerticalTop() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAlignVerticalTop", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgAppLogo() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgAppLogo", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgArrowClick() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgArrowClick", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgBalanceCredit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBalanceCredit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgBalanceDebit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBalanceDebit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgBlank() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBlank", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgBookOpen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBookOpen", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgBox() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBox", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculateAdjust() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculateAdjust", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculatedBlank() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedBlank", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculatedEquals() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedEquals", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculatedMinus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedMinus", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculatedPlus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedPlus", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCalculateEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculateEdit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCancel() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCancel", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgClose() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgClose", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgColumnAlignHorizontalCenter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgColumnAlignHorizontalCenter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgColumnAlignHorizontalLeft() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgColumnAlignHorizontalLeft", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgColumnAlignHorizontalLeftCenter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgColumnAlignHorizontalLeftCenter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgColumnAlignHorizontalRight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgColumnAlignHorizontalRight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgColumnAlignHorizontalrightCenter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgColumnAlignHorizontalrightCenter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCurrencySign() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCurrencySign", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorClick() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorClick", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorColumnResize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorColumnResize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorDragMove() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorDragMove", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorDragNone() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorDragNone", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorGrabClosed() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorGrabClosed", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorGrabOpen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorGrabOpen", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPaint() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPaint", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointer() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointer", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerAction() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerAction", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerDetail() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerDetail", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerFont() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerFont", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerInfo() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerInfo", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerInvisible() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerInvisible", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerVisible() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerVisible", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorPointerWarning() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPointerWarning", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorRowResize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorRowResize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgCursorTextSelect() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorTextSelect", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgDate() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgDate", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgDecimalsFormattingActual() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgDecimalsFormattingActual", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgDecimalsFormattingRounded() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgDecimalsFormattingRounded", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgDecimalsFormattingShortened() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgDecimalsFormattingShortened", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgEdit", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgExport() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgExport", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFastForward() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFastForward", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFile() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFile", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileClose() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileClose", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileNew() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileNew", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileOpen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileOpen", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileSave() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileSave", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileSave1() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileSave1", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileSaveAs() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileSaveAs", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileSmaller() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileSmaller", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFileZip() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFileZip", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFinancials() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFinancials", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFont() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFont", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFontBold() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFontBold", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFontItalic() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFontItalic", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFontSize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFontSize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFontStrikeout() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFontStrikeout", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFontUnderline() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFontUnderline", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgForced() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgForced", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgForecolor() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgForecolor", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFormulaEquals() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFormulaEquals", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgHandClick() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgHandClick", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgHelp() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgHelp", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgHighlight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgHighlight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgHome() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgHome", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgImport() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgImport", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgIndentDecrease() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgIndentDecrease", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgIndentIncrease() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgIndentIncrease", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInfinity() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInfinity", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInfo() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInfo", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInsertAfter() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInsertAfter", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInsertBefore() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInsertBefore", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInsertIn() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInsertIn", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInvisible() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInvisible", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgInvisibleLight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgInvisibleLight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLinesCurved() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLinesCurved", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLinesNone() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLinesNone", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLinesStraight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLinesStraight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLink() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLink", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgList() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgList", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgList2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgList2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLoading() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLoading", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLocked() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLocked", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLookup() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLookup", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgMathEquals() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgMathEquals", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgMathMinus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgMathMinus", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgMathPlus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgMathPlus", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgNew() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgNew", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgNoteIndicator() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgNoteIndicator", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgNotesShow() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgNotesShow", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgOk() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOk", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgOptimize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOptimize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgOptimizeWidth() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOptimizeWidth", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgOrientationLandscape() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOrientationLandscape", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgOrientationPortrait() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOrientationPortrait", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgPageSetup() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPageSetup", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgPaginated() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPaginated", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgPlay() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPlay", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgPrint() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPrint", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRadioSelected() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRadioSelected", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRadioUnselected() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRadioUnselected", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRangeGroupAdd() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRangeGroupAdd", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRangeGroupCollapsed() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRangeGroupCollapsed", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRangeGroupExpanded() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRangeGroupExpanded", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRangeGroupRemove() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRangeGroupRemove", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRefresh() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRefresh", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRemove() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRemove", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgReopen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgReopen", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgReports() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgReports", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRewind() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRewind", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRibbonMaximize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRibbonMaximize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRibbonMinimize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRibbonMinimize", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSearch() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSearch", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSelected() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSelected", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgServer() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgServer", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSettings() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSettings", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSnapshot() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSnapshot", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSortAscending() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSortAscending", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSortDescending() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSortDescending", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgStop() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgStop", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTest() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTest", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTheme() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTheme", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgToolTip() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgToolTip", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewCheckboxChecked() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewCheckboxChecked", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewCheckboxMixed() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewCheckboxMixed", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewCheckboxUnchecked() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewCheckboxUnchecked", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewCollapsed() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewCollapsed", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewCollapsedVersion2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewCollapsedVersion2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewExpanded() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewExpanded", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTreeviewExpandedVersion2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTreeviewExpandedVersion2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgUndo() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgUndo", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgUnknown() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgUnknown", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgUnlocked() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgUnlocked", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgUser() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgUser", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgVisible() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgVisible", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgVisibleLight() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgVisibleLight", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWait() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWait", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWarning() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWarning", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWarningColored() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWarningColored", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWbCorner() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWbCorner", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWbCursorDragFill() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWbCursorDragFill", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWeb() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWeb", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbook() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbook", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookAlternatingRows() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookAlternatingRows", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookGridLinesBoth() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookGridLinesBoth", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookGridLinesHorizontal() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookGridLinesHorizontal", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookGridLinesNone() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookGridLinesNone", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookGridLinesVertical() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookGridLinesVertical", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWorkbookSettings() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookSettings", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgWsRecalculate() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWsRecalculate", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgZoom() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgZoom", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgContracts() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgContracts", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgDisclosures() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgDisclosures", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgEntity() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgEntity", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgFact() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFact", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgLineItems() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLineItems", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgPeriodTypeDuration() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPeriodTypeDuration", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgRelationships() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRelationships", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSecurity() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSecurity", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSend() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSend", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgSendLog() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSendLog", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Public ReadOnly Property svgTaxonomy() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgTaxonomy", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
