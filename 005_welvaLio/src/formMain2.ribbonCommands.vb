' Ribbon and status-bar wiring for the main form: one-time setup of button tags and saved
' preferences, theme-aware images, and the click and toggle handlers that pass ribbon actions to
' the contracts workbook and the workbook settings. Grid-line and alternating-row choices
' round-trip through user.settings: initializeRibbonMenu reads the keys "wsGridLines" and
' "wsAlternatingRows", and the toggle handlers write them back. The decimals mode moves both ways
' between the decimalsFormatting value and a three-button toggle set. refreshDecimalsFormatting
' moves the value onto the buttons, and setDecimalsFormatting moves the pressed button onto the
' value. refreshImages builds a single classVectorGraphics, and the helper refresh methods that
' receive it draw with it.
Imports FarPoint.Win.Spread
Imports C1.Win.Ribbon
Imports libCommon
Imports libCommon.moduleSysEnums
Imports libCommon.classHelpItems
Imports libCommon.classCultureInfos
Imports libCommon.moduleThemes
Imports clXBRL
Imports clXBRL.moduleXbrlGeneral
Imports libInstance
Imports libInstance.modulePzInstanceGeneral
Imports libInstance.classDimension
Imports libInstance.classDimensions
Imports libInstance.classDimensionsCollection
Imports libInstance.classFiles
Imports libInstance.classWbContracts
Imports libInstance.classContracts
Imports libInstance.classContracts.classContract
Imports libInstance.classFinancials
Imports libInstance.classFinancials.classStatement
Imports libInstance.classFinancials.classStatements
Imports libInstance.classFinancials.classLineItem
Imports libInstance.classFinancials.classLineItems
Imports libInstance.classFinancials.classEra
Imports libInstance.classFinancials.classEras
Imports libInstance.classPeriod

Partial Public Class formMain2
    Inherits C1RibbonForm
    ''' <summary>
    ''' Runs once to prepare the ribbon. The Tag values must be in place before any handler reads
    ''' PressedButton.Tag.
    ''' </summary>
    Private Sub initializeRibbonMenu()
        ' The same entity group is inserted at position 0 of three tabs, so it leads each of them.
        rtContracts.Groups.Insert(0, rgEntity)
        rtDisclosures.Groups.Insert(0, rgEntity)
        rtReports.Groups.Insert(0, rgEntity)
        ' Each grid-line button carries its GridLines value in Tag.
        ' rtbWsShowGridLines_PressedButtonChanged casts the pressed button's Tag back to
        ' GridLines, so the tags are set before the saved setting presses a button below.
        rtbWsShowGridLinesBoth.Tag = GridLines.Both
        rtbWsShowGridLinesHorizontal.Tag = GridLines.Horizontal
        rtbWsShowGridLinesVertical.Tag = GridLines.Vertical
        rtbWsShowGridLinesNone.Tag = GridLines.None
        ' The stored value is the integer that rtbWsShowGridLines_PressedButtonChanged writes with
        ' CInt(gridline). With no stored setting the default is Both. Any other number,
        ' including an unknown one, falls through to None.
        Dim gridType As Integer = user.settings.getInteger("wsGridLines", GridLines.Both)
        ' Example: if the stored integer equals CInt(GridLines.Vertical), only the vertical button
        ' is pressed.
        Select Case gridType
            Case GridLines.Both
                Me.rtbWsShowGridLinesBoth.Pressed = True
            Case GridLines.Horizontal
                Me.rtbWsShowGridLinesHorizontal.Pressed = True
            Case GridLines.Vertical
                Me.rtbWsShowGridLinesVertical.Pressed = True
            Case Else
                Me.rtbWsShowGridLinesNone.Pressed = True
        End Select
        ' With no stored value the alternating-row toggle starts pressed.
        Me.rtbWsAlternatingRows.Pressed = user.settings.getBoolean("wsAlternatingRows", True)
        ' A stored False leaves the button released without a PressedChanged, so the workbook
        ' setting is handed the button state here as well.
        wbSettings.alternatingRows = Me.rtbWsAlternatingRows.Pressed
        ' The combo lists fixed sizes. Str puts a leading space before a positive number, so the
        ' text of 8 is " 8". The numeric size goes into Tag, so the size can be read back without
        ' parsing the text.
        Dim intSizes As New List(Of Short) From {8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72}
        ' Each Short from the list widens to Integer here, and that Integer is what goes into Tag.
        For Each intSize As Integer In intSizes
            rcbFontSize.Items.Add(Str(intSize)).Tag = intSize
        Next
        ' Each alignment toggle carries its enumAlignment value in Tag.
        rtbAlignHLeft.Tag = enumAlignment.HAlignLeft
        rtbAlignHCenter.Tag = enumAlignment.HAlignCenter
        rtbAlignHRight.Tag = enumAlignment.HAlignRight
        rtbAlignVTop.Tag = enumAlignment.VAlignTop
        rtbAlignVMiddle.Tag = enumAlignment.VAlignMiddle
        rtbAlignVBottom.Tag = enumAlignment.VAlignBottom
    End Sub
    ''' <summary>
    ''' The guard makes repeated calls harmless, because the first helper stays bound to rcbZoom,
    ''' rtbZoom and rbZoom.
    ''' </summary>
    Private Sub initializeStatusBar()
        ' initialize made the zoom helper before the workbook subscribed to it; a second helper on
        ' the same controls would double the zoom list and both would handle every click.
        If wbZoomHelper Is Nothing Then wbZoomHelper = New classWbZoomHelper(rcbZoom, rtbZoom, rbZoom)
    End Sub
    ''' <summary>
    ''' A theme change redraws every ribbon and status-bar image. The tab icons in particular take
    ''' their color from the current theme.
    ''' </summary>
    Private Sub applicationThemeChanged(e As EventArgs)
        Me.refreshImages()
    End Sub
    ''' <summary>
    ''' Assigns an image to every ribbon, menu and status-bar item from the SVG resources, and also
    ''' rebuilds the Tag objects of the line-style buttons. Calling it again replaces all images and
    ''' those tags.
    ''' </summary>
    Private Sub refreshImages()
        ' The form icon is tinted with a fixed color, so a theme change does not alter it.
        Me.Icon = IconFactory.getIcon(My.Resources.svgEntity, Color.DarkGoldenrod)
        ' One vector-graphics instance serves every call in this block and is disposed at End
        ' Using. The tab and minimize helpers receive it, so they draw with it rather than
        ' creating their own.
        Using v As New classVectorGraphics
            v.setRibbonItemImage(RAM, My.Resources.svgFileOpen)
            v.setRibbonItemImage(RAMFileOpen, My.Resources.svgFile, True, True)
            v.setRibbonItemImage(RAMFileSave, My.Resources.svgFileSave, True, True)
            v.setRibbonItemImage(RAMFileSaveAs, My.Resources.svgFileSaveAs, True, True)
            v.setRibbonItemImage(RAMFileClose, My.Resources.svgFileClose, True, True)
            v.setRibbonItemImage(RAMFileNew, My.Resources.svgFileNew, True, True)
            v.setRibbonItemImage(RAMPrint, My.Resources.svgPrint, True, True)
            v.setRibbonItemImage(RAMImport, My.Resources.svgImport, True, True)
            v.setRibbonItemImage(RAMImportFinancials, My.Resources.svgFinancials, True, True)
            v.setRibbonItemImage(RAMImportContracts, My.Resources.svgContracts, True, True)
            v.setRibbonItemImage(RAMImportFile, My.Resources.svgFile, True, True)
            v.setRibbonItemImage(RAMImportWeb, My.Resources.svgWeb, True, True)
            v.setRibbonItemImage(BAMUserSettings, My.Resources.svgUser, True, True)
            v.setRibbonItemImage(BAMProgramSettings, My.Resources.svgSettings, True, True)
            v.setRibbonItemImage(BAMJalnoVexHome, My.Resources.svgHome, True, True)
            v.setRibbonItemImage(rmSettings, My.Resources.svgSettings, True, True)
            v.setRibbonItemImage(rmTheme, My.Resources.svgTheme, True, True)
            v.setRibbonItemImage(rbHelp, My.Resources.svgHelp, True, True)
            v.setRibbonItemImage(rmSheetStyle, My.Resources.svgWorkbookSettings, True, True)
            v.setRibbonItemImage(rtbWsShowGridLinesBoth, My.Resources.svgWorkbookGridLinesBoth, True, True)
            v.setRibbonItemImage(rtbWsShowGridLinesHorizontal, My.Resources.svgWorkbookGridLinesHorizontal, True, True)
            v.setRibbonItemImage(rtbWsShowGridLinesVertical, My.Resources.svgWorkbookGridLinesVertical, True, True)
            v.setRibbonItemImage(rtbWsShowGridLinesNone, My.Resources.svgWorkbookGridLinesNone, True, True)
            v.setRibbonItemImage(rtbWsAlternatingRows, My.Resources.svgWorkbookAlternatingRows, True, True)
            ' The decimals toggles are given Nothing as the second image, so each shows only its
            ' own icon.
            v.setRibbonToggleButtonImage(rtbDecimalsFormattingActual, My.Resources.svgDecimalsFormattingActual, Nothing, True, True)
            v.setRibbonToggleButtonImage(rtbDecimalsFormattingRound, My.Resources.svgDecimalsFormattingRounded, Nothing, True, True)
            v.setRibbonToggleButtonImage(rtbDecimalsFormattingShortened, My.Resources.svgDecimalsFormattingShortened, Nothing, True, True)
            v.setRibbonItemImage(rbWsOptimize, My.Resources.svgOptimize, True, True)
            v.setRibbonItemImage(rbWsRecalculateAll, My.Resources.svgWsRecalculate, True, True)
            v.setRibbonItemImage(rbTooltips, My.Resources.svgToolTip, True, True)

            ' The tab icons are drawn with the theme's tab text color.
            refreshRibbonTabImages(v)
            ' The minimize button's icon depends on the current rbMain.Minimized state.
            refreshRbRibbonMinimizeImages(v)
            ' Nothing is passed here, so refreshTaxonomyImages creates its own instance and
            ' disposes it again.
            refreshTaxonomyImages(Nothing)

            ' The status-bar items go through a separate setter with False as the last argument,
            ' unlike the ribbon items above.
            v.setStatusBarItemImage(rbStatusCancel, My.Resources.svgCancel, False)
            v.setStatusBarItemImage(rbZoom, My.Resources.svgZoom, False)

            v.setRibbonItemImage(rgEntity, My.Resources.svgEntity, True, True)
            v.setRibbonItemImage(rbEntity, My.Resources.svgEntity, True, True)
            v.setRibbonItemImage(rbContacts, My.Resources.svgRelationships, True, True)

            v.setRibbonItemImage(rgFinancials, My.Resources.svgFinancials, True, True)
            v.setRibbonItemImage(sbSend, My.Resources.svgSend, Nothing, True, True)
            v.setRibbonMenuItemImage(rbSend, My.Resources.svgSend, True, True)
            v.setRibbonMenuItemImage(rbSendLog, My.Resources.svgSendLog, True, True)
            v.setRibbonMenuItemImage(rbSendSettings, My.Resources.svgSecurity, True, True)

            v.setRibbonItemImage(rsbEras, My.Resources.svgPeriodTypeDuration, Nothing, True, True)
            v.setRibbonMenuItemImage(rbErasNewEraIn, My.Resources.svgInsertIn, True, True)
            v.setRibbonMenuItemImage(rbErasNewRootEraUp, My.Resources.svgInsertAfter, True, True)
            v.setRibbonMenuItemImage(rbErasNewRootEraDown, My.Resources.svgInsertBefore, True, True)
            v.setRibbonMenuItemImage(rbEraEdit, My.Resources.svgEdit, True, True)
            v.setRibbonMenuItemImage(rbErasOptimizeWidth, My.Resources.svgOptimizeWidth, True, True)
            v.setRibbonMenuItemImage(rbEraDelete, My.Resources.svgRemove, True, True)
            v.setRibbonMenuToggleButtonImage(rtbErasTitlesTerse, My.Resources.svgBlank, My.Resources.svgSelected, True, True)
            v.setRibbonMenuItemImage(rbErasShow, My.Resources.svgVisible, True, True)
            v.setRibbonMenuItemImage(rbErasHide, My.Resources.svgInvisible, True, True)

            ' These era items take a plain Image set at the small size, reusing the same icons as
            ' the matching rsbEras menu items above.
            cErasNewEraIn.Image = v.getResourceImage(My.Resources.svgInsertIn, defaultSmallImageSizeInTwips)
            cErasNewRootEraUp.Image = v.getResourceImage(My.Resources.svgInsertAfter, defaultSmallImageSizeInTwips)
            cErasNewRootEraDown.Image = v.getResourceImage(My.Resources.svgInsertBefore, defaultSmallImageSizeInTwips)
            cEraEdit.Image = v.getResourceImage(My.Resources.svgEdit, defaultSmallImageSizeInTwips)
            cErasOptimizeWidth.Image = v.getResourceImage(My.Resources.svgOptimizeWidth, defaultSmallImageSizeInTwips)
            cEraDelete.Image = v.getResourceImage(My.Resources.svgRemove, defaultSmallImageSizeInTwips)
            cErasShow.Image = v.getResourceImage(My.Resources.svgVisible, defaultSmallImageSizeInTwips)
            cErasHide.Image = v.getResourceImage(My.Resources.svgInvisible, defaultSmallImageSizeInTwips)

            v.setRibbonItemImage(rsbNotes, My.Resources.svgNotesShow, Nothing, True, True)
            v.setRibbonMenuItemImage(rtbNoteIndicatorVisible, My.Resources.svgNoteIndicator, True, True)
            v.setRibbonMenuItemImage(rbNewNote, My.Resources.svgNew, True, True)
            v.setRibbonMenuItemImage(rbRemoveNote, My.Resources.svgRemove, True, True)
            v.setRibbonMenuItemImage(rbShowAllNotes, My.Resources.svgVisible, True, True)
            v.setRibbonMenuItemImage(rbHideAllNotes, My.Resources.svgInvisible, True, True)

            v.setRibbonItemImage(rmStatements, My.Resources.svgFinancials, True, True)
            v.setRibbonItemImage(rmStatementsNew, My.Resources.svgNew, True, True)
            v.setRibbonMenuItemImage(rbStatementsRemove, My.Resources.svgRemove, True, True)

            v.setRibbonItemImage(rgLineItems, My.Resources.svgSettings, True, True)
            v.setRibbonItemImage(rsbFinancialsEditMode, My.Resources.svgLineItems, Nothing, True, True)
            v.setRibbonMenuItemImage(rbLineItemNew, My.Resources.svgNew, True, True)
            v.setRibbonMenuItemImage(rbLineItemEdit, My.Resources.svgEdit, True, True)
            v.setRibbonMenuItemImage(rbLineItemRemove, My.Resources.svgRemove, True, True)

            v.setRibbonItemImage(rbDefaultFontName, My.Resources.svgRefresh, True, True)
            v.setRibbonItemImage(rbDefaultFontSize, My.Resources.svgRefresh, True, True)
            v.setRibbonItemImage(rtbFontBold, My.Resources.svgFontBold, True, True)
            v.setRibbonItemImage(rtbFontUnderline, My.Resources.svgFontUnderline, True, True)
            v.setRibbonItemImage(rtbFontItalic, My.Resources.svgFontItalic, True, True)
            v.setRibbonItemImage(rtbFontStrikeout, My.Resources.svgFontStrikeout, True, True)
            v.setRibbonItemImage(rbRangeGroup, My.Resources.svgRangeGroupAdd, True, True)

            v.setRibbonItemImage(rtbAlignHLeft, My.Resources.svgAlignHorizontalLeft, True, True)
            v.setRibbonItemImage(rtbAlignHCenter, My.Resources.svgAlignHorizontalCenter, True, True)
            v.setRibbonItemImage(rtbAlignHRight, My.Resources.svgAlignHorizontalRight, True, True)
            v.setRibbonItemImage(rtbAlignVTop, My.Resources.svgAlignVerticalTop, True, True)
            v.setRibbonItemImage(rtbAlignVMiddle, My.Resources.svgAlignVerticalCenter, True, True)
            v.setRibbonItemImage(rtbAlignVBottom, My.Resources.svgAlignVerticalBottom, True, True)

            v.setRibbonItemImage(rtbShowCurrencySign, My.Resources.svgCurrencySign, True, True)

            ' Each line-style button shows a pattern drawn from two numbers, and the menu itself
            ' shows the 0,0 pattern.
            rmLines.SmallImage = v.getLinesImage(0, 0, defaultSmallImageSizeInTwips)
            rtbLines00.SmallImage = v.getLinesImage(0, 0, defaultSmallImageSizeInTwips)
            rtbLines10.SmallImage = v.getLinesImage(1, 0, defaultSmallImageSizeInTwips)
            rtbLines11.SmallImage = v.getLinesImage(1, 1, defaultSmallImageSizeInTwips)
            rtbLines20.SmallImage = v.getLinesImage(2, 0, defaultSmallImageSizeInTwips)
            rtbLines21.SmallImage = v.getLinesImage(2, 1, defaultSmallImageSizeInTwips)
            rtbLines22.SmallImage = v.getLinesImage(2, 2, defaultSmallImageSizeInTwips)
            rtbLines01.SmallImage = v.getLinesImage(0, 1, defaultSmallImageSizeInTwips)
            rtbLines02.SmallImage = v.getLinesImage(0, 2, defaultSmallImageSizeInTwips)
            rtbLines12.SmallImage = v.getLinesImage(1, 2, defaultSmallImageSizeInTwips)
            ' Each Tag is built with the same two numbers as that button's image, plus top and
            ' bottom alignment and True. New objects replace the previous tags on every refresh.
            rtbLines00.Tag = New classLines(0, 0, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines10.Tag = New classLines(1, 0, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines11.Tag = New classLines(1, 1, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines20.Tag = New classLines(2, 0, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines21.Tag = New classLines(2, 1, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines22.Tag = New classLines(2, 2, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines01.Tag = New classLines(0, 1, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines02.Tag = New classLines(0, 2, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)
            rtbLines12.Tag = New classLines(1, 2, enumAlignment.VAlignTop, enumAlignment.VAlignBottom, True)

            ' The visibility toggle is given both the visible and the invisible icon.
            v.setRibbonToggleButtonImage(rtbInvisible, My.Resources.svgVisible, My.Resources.svgInvisible, True, True)

            v.setRibbonItemImage(rcpBackcolor, My.Resources.svgHighlight, Nothing, True, True)
            v.setRibbonItemImage(rcpForecolor, My.Resources.svgForecolor, Nothing, True, True)

            v.setRibbonItemImage(rgContracts, My.Resources.svgContracts, True, True)
            v.setRibbonItemImage(rmContracts, My.Resources.svgContracts, True, True)

            v.setRibbonMenuItemImage(rbContractNew, My.Resources.svgNew, True, True)
            v.setRibbonMenuItemImage(rbContractEdit, My.Resources.svgEdit, True, True)
            v.setRibbonMenuItemImage(rbContractDelete, My.Resources.svgRemove, True, True)
            v.setRibbonMenuItemImage(rbContractClose, My.Resources.svgClose, True, True)
            v.setRibbonMenuItemImage(rbContractReopen, My.Resources.svgReopen, True, True)
            v.setRibbonMenuItemImage(rbContractsImport, My.Resources.svgImport, True, True)
            v.setRibbonMenuItemImage(rbContractsList, My.Resources.svgList, True, True)

            ' The contracts mode toggle gets two icons, one for each mode that setContractWSMode
            ' switches between.
            v.setRibbonToggleButtonImage(rtbContractsEnterAdjust, My.Resources.svgCalculateAdjust, My.Resources.svgCalculateEdit, True, True)


            v.setRibbonItemImage(rgDisclosures, My.Resources.svgDisclosures, True, True)
            v.setRibbonItemImage(rmDisclosures, My.Resources.svgDisclosures, True, True)

            v.setRibbonMenuItemImage(rbDisclosureNew, My.Resources.svgNew, True, True)
            v.setRibbonMenuItemImage(rbDisclosureEdit, My.Resources.svgEdit, True, True)
            v.setRibbonMenuItemImage(rbDisclosureRemove, My.Resources.svgRemove, True, True)

            v.setRibbonItemImage(rgReports, My.Resources.svgReports, True, True)
            v.setRibbonItemImage(rmReports, My.Resources.svgReports, True, True)
            v.setRibbonItemImage(rmReportNew, My.Resources.svgNew, True, True)
            v.setRibbonItemImage(rbReportEdit, My.Resources.svgEdit, True, True)
            v.setRibbonItemImage(rbReportSnapshot, My.Resources.svgSnapshot, True, True)
            v.setRibbonItemImage(rmReportExport, My.Resources.svgExport, True, True)
            v.setRibbonItemImage(rbReportRemove, My.Resources.svgRemove, True, True)
            v.setRibbonItemImage(rglReports, My.Resources.svgSnapshot, True, True)

            ' Keeps a tiny bitmap of the fact icon in a form field, and each refresh replaces it.
            iFactTiny = v.getResourceBitmap(My.Resources.svgFact, defaultTinyImageSizeInTwips, Nothing)
        End Using

    End Sub
    ''' <summary>
    ''' Redraws the four tab icons. When no instance is passed, it creates one.
    ''' </summary>
    Private Sub refreshRibbonTabImages(Optional v As classVectorGraphics = Nothing)

        If v Is Nothing Then v = New classVectorGraphics

        ' Reads the theme's default tab text color, so the icons match the tab captions after a
        ' theme switch.
        Dim c As Color = getThemeColor("C1Ribbon\Tabs\Default\TextColor", Nothing, Nothing)
        v.setRibbonItemImage(rtFinancials, My.Resources.svgFinancials, c)
        v.setRibbonItemImage(rtContracts, My.Resources.svgContracts, c)
        v.setRibbonItemImage(rtDisclosures, My.Resources.svgDisclosures, c)
        v.setRibbonItemImage(rtReports, My.Resources.svgReports, c)

    End Sub
    ''' <summary>
    ''' Shows the maximize icon while the ribbon is minimized and the minimize icon otherwise. It
    ''' has to run again whenever rbMain.Minimized changes for the icon to stay correct.
    ''' </summary>
    Private Sub refreshRbRibbonMinimizeImages(Optional v As classVectorGraphics = Nothing)
        If v Is Nothing Then v = New classVectorGraphics
        If rbMain.Minimized Then
            v.setRibbonItemImage(rbRibbonMinimize, My.Resources.svgRibbonMaximize, True, True)
        Else
            v.setRibbonItemImage(rbRibbonMinimize, My.Resources.svgRibbonMinimize, True, True)
        End If
    End Sub
    ''' <summary>
    ''' Shows the taxonomy's short title and an icon for its loading state on the status-bar menu.
    ''' </summary>
    Private Sub refreshTaxonomyImages(Optional v As classVectorGraphics = Nothing)
        ' ownsV records whether the instance was created here, so only that instance is disposed
        ' at the end and a caller's instance is left alone.
        Dim ownsV As Boolean = (v Is Nothing)
        If ownsV Then v = New classVectorGraphics
        rmTaxonomy.Text = xbrlTaxonomy.shortTitle
        Dim img() As Byte = Nothing
        ' ok shows the taxonomy icon and loading shows the wait icon. unknown and any other state
        ' show the warning icon.
        Select Case xbrlTaxonomy.state
            Case clXBRL.classXbrlSchema.enumState.unknown
                img = My.Resources.svgWarning
            Case clXBRL.classXbrlSchema.enumState.loading
                img = My.Resources.svgWait
            Case clXBRL.classXbrlSchema.enumState.ok
                img = My.Resources.svgTaxonomy
            Case Else
                img = My.Resources.svgWarning
        End Select
        v.setStatusBarItemImage(rmTaxonomy, img, False)
        If ownsV Then v.Dispose()
    End Sub
    ''' <summary>
    ''' Keeps the workbook mode in step with the toggle each time it is pressed or released.
    ''' </summary>
    Private Sub rtbContractsEnterAdjust_PressedChanged(sender As Object, e As EventArgs) Handles rtbContractsEnterAdjust.PressedChanged
        setContractWSMode(rtbContractsEnterAdjust.Pressed)
    End Sub
    ''' <summary>
    ''' Pressed means adjust mode with the caption "Adjust". Released means edit mode, but the
    ''' caption reads "Enter".
    ''' </summary>
    Private Sub setContractWSMode(ByVal adjust As Boolean)
        If adjust Then
            rtbContractsEnterAdjust.Text = "Adjust"
            wbContracts.mode = classWbContracts.enumMode.adjust
        Else
            rtbContractsEnterAdjust.Text = "Enter"
            wbContracts.mode = classWbContracts.enumMode.edit
        End If
    End Sub
    ''' <summary>
    ''' Edit, delete and close all act on the active contract only. When tryGetActiveContract finds
    ''' none, nothing happens.
    ''' </summary>
    Private Sub rbContractEdit_Click(sender As Object, e As EventArgs) Handles rbContractEdit.Click
        Dim contract As classContract = Nothing
        If wbContracts.tryGetActiveContract(contract) Then wbContracts.editContract(contract)
    End Sub
    ''' <summary>
    ''' A new contract needs no selection, so addContract is called directly.
    ''' </summary>
    Private Sub rbContractNew_Click(sender As Object, e As EventArgs) Handles rbContractNew.Click
        wbContracts.addContract()
    End Sub
    Private Sub rbContractDelete_Click(sender As Object, e As EventArgs) Handles rbContractDelete.Click
        Dim contract As classContract = Nothing
        If wbContracts.tryGetActiveContract(contract) Then wbContracts.deleteContract(contract)
    End Sub
    ''' <summary>
    ''' The close and reopen items share this handler. Both pass the active contract to
    ''' closeContract.
    ''' </summary>
    Private Sub rbContractCloseReopen_Click(sender As Object, e As EventArgs) Handles rbContractClose.Click, rbContractReopen.Click
        Dim contract As classContract = Nothing
        If wbContracts.tryGetActiveContract(contract) Then wbContracts.closeContract(contract)
    End Sub
    ''' <summary>
    ''' Shows the tooltip dialog modally, and the form is disposed when it closes.
    ''' </summary>
    Private Sub rbTooltips_Click(sender As Object, e As EventArgs) Handles rbTooltips.Click
        Using tooltips As New formToolTips
            tooltips.ShowDialog()
        End Using
    End Sub
    ''' <summary>
    ''' Only the first button's PressedButtonChanged is subscribed. The grid-line toggles work as
    ''' one set, so its PressedButton is whichever button is pressed, and that button's Tag gives
    ''' the GridLines value.
    ''' </summary>
    Private Sub rtbWsShowGridLines_PressedButtonChanged(sender As Object, e As EventArgs) Handles rtbWsShowGridLinesBoth.PressedButtonChanged
        Dim gridline As FarPoint.Win.Spread.GridLines = CType(CType(sender, RibbonToggleButton).PressedButton.Tag, FarPoint.Win.Spread.GridLines)
        ' The workbook settings change before the value is saved, so the sheets update even if
        ' saving fails.
        wbSettings.gridlines = gridline
        ' The value is saved as an integer, so initializeRibbonMenu can read it back and match it
        ' against the GridLines values there.
        user.settings.setValue("wsGridLines", CInt(gridline))
    End Sub
    ''' <summary>
    ''' Applies the toggle to the workbook settings and saves it under "wsAlternatingRows", which
    ''' initializeRibbonMenu reads at the next start.
    ''' </summary>
    Private Sub rtbWsAlternatingRows_PressedChanged(sender As Object, e As EventArgs) Handles rtbWsAlternatingRows.PressedChanged
        wbSettings.alternatingRows = rtbWsAlternatingRows.Pressed
        user.settings.setValue("wsAlternatingRows", rtbWsAlternatingRows.Pressed)
    End Sub
    ''' <summary>
    ''' Raises the workbook optimize request with Nothing as the first argument and True as the
    ''' second.
    ''' </summary>
    Private Sub rbWsOptimize_Click(sender As Object, e As EventArgs) Handles rbWsOptimize.Click
        raiseEventWbOptimizeRequested(Nothing, True)
    End Sub
    ''' <summary>
    ''' Brings the decimals toggle set back in line with the current mode when that mode changes.
    ''' </summary>
    Private Sub _decimalsFormattingChanged(sender As Object, e As enumDecimalsFormatting)
        refreshDecimalsFormatting()
        ' the cells read the mode when they paint, so all sheets are repainted
        wbContracts.scContracts.Invalidate(True)
    End Sub
    ''' <summary>
    ''' Presses the toggle that matches decimalsFormatting. The set is reached through
    ''' rtbDecimalsFormattingActual, and a value outside the three cases leaves the pressed button
    ''' as it was.
    ''' </summary>
    Private Sub refreshDecimalsFormatting()
        Select Case decimalsFormatting
            Case enumDecimalsFormatting.actual
                rtbDecimalsFormattingActual.PressedButton = rtbDecimalsFormattingActual
            Case enumDecimalsFormatting.rounded
                rtbDecimalsFormattingActual.PressedButton = rtbDecimalsFormattingRound
            Case enumDecimalsFormatting.shortened
                rtbDecimalsFormattingActual.PressedButton = rtbDecimalsFormattingShortened
        End Select
    End Sub
    ''' <summary>
    ''' This handler is subscribed on the first toggle of the decimals set, so a change of pressed
    ''' button anywhere in the set ends here.
    ''' </summary>
    Private Sub rtbDecimalsFormatting_PressedButtonChanged(sender As Object, e As EventArgs) Handles rtbDecimalsFormattingActual.PressedButtonChanged
        setDecimalsFormatting()
    End Sub
    ''' <summary>
    ''' Works in the opposite direction to refreshDecimalsFormatting: it reads the pressed button
    ''' and sets decimalsFormatting from it.
    ''' </summary>
    Private Sub setDecimalsFormatting()
        ' The menu face copies the pressed button's icon, and its text is cleared, so the menu
        ' shows the chosen mode by its icon alone.
        rmDecimalsFormatting.SmallImage = rtbDecimalsFormattingActual.PressedButton.SmallImage
        rmDecimalsFormatting.Text = ""
        ' The Select Case compares the pressed button against each of the three toggles. Example:
        ' pressing the round toggle sets the rounded mode.
        Select Case rtbDecimalsFormattingActual.PressedButton
            Case rtbDecimalsFormattingActual : decimalsFormatting = enumDecimalsFormatting.actual
            Case rtbDecimalsFormattingRound : decimalsFormatting = enumDecimalsFormatting.rounded
            Case rtbDecimalsFormattingShortened : decimalsFormatting = enumDecimalsFormatting.shortened
        End Select
    End Sub
    ''' <summary>
    ''' Unlike the other handlers this one is Public. It only raises the recalculate-all event.
    ''' </summary>
    Public Sub rbWsRecalculateAll_Click(sender As Object, e As EventArgs) Handles rbWsRecalculateAll.Click
        raiseEventWsRecalculateAll()
    End Sub
    ''' <summary>
    ''' The print item shows the contracts workbook report.
    ''' </summary>
    Private Sub RAMPrint_Click(sender As Object, e As EventArgs) Handles RAMPrint.Click
        wbContracts.showReport()
    End Sub
    ''' <summary>
    ''' Writes every contract to the console with its status for the era shown in the contracts
    ''' workbook.
    ''' </summary>
    Private Sub debug1()
        For Each c As classContract In instance.contracts.dicContracts.Values
            ' The status is computed for the era shown in the contracts workbook, so the output
            ' changes with that era.
            Dim iStatus As classContract.enumStatus = classContract.getStatus(c, wbContracts.era)
            ' The last value is the received flag alone. And keeps only that bit, so a status
            ' holding received plus other flags prints True, and a status without it prints False.
            Console.WriteLine("contract:{0} status:{1} {2}", c.ContractNumber, classContract.statusToString(iStatus), (iStatus And classContract.enumStatus.received) <> 0)

        Next
    End Sub
End Class
