Imports clXBRL.moduleXbrlGeneral
Imports C1.Win.Ribbon
Imports libCommon
Imports libCommon.moduleSysGeneral
Imports libInstance
Imports libInstance.classEras
Imports libInstance.moduleTest
Imports clXBRL
Imports System.Globalization

''' <summary>
''' Mainform of Sphinx
''' </summary>
''' <remarks></remarks>
Partial Public Class formMain2
    Inherits C1.Win.Ribbon.C1RibbonForm

   ''' <summary>
   ''' initialize form
   ''' </summary>
   ''' <param name="sender"></param>
   ''' <param name="e"></param>
   ''' <remarks></remarks>
   Private Sub formMain2_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

      initialize()

   End Sub

   Private Sub formMain2_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

      ' the user settings changed in this run are written to disk for the next start
      user.save()

   End Sub

   Private Sub rbMain_SelectedTabChanged(sender As System.Object, e As System.EventArgs) Handles rbMain.SelectedTabChanged

   End Sub

   Private Sub rbRibbonMinimize_Click(sender As System.Object, e As System.EventArgs) Handles rbRibbonMinimize.Click

      ' This toggles between minimized and expanded, and the MinimizedChanged handler below
      ' updates the button images to match.
      rbMain.Minimized = Not rbMain.Minimized

   End Sub

   Private Sub ribbonMain_MinimizedChanged(sender As Object, e As System.EventArgs) Handles rbMain.MinimizedChanged

      refreshRbRibbonMinimizeImages(Nothing)

   End Sub

   Private Sub rbHelp_Click(sender As System.Object, e As System.EventArgs) Handles rbHelp.Click

   End Sub

   Private Sub rbContractsList_Click(sender As System.Object, e As System.EventArgs) Handles rbContractsList.Click

      ' A new dialog is created on each click, so no state from an earlier list session carries
      ' over.
      Using formContracts As New formContracts
      formContracts.instance = instance
      formContracts.ShowDialog()
      ' Edits are applied only when the dialog was not cancelled and reports changed records, so
      ' closing it any other way leaves the contracts and workbook untouched.
      If Not formContracts.cancelled AndAlso formContracts.updateRecords Then
         instance.contracts.updateContracts(formContracts.editContracts)
         ' The workbook is refreshed only after the contracts are updated, so it shows the edited
         ' records rather than the old ones.
         wbContracts.refreshData()
      End If
      End Using

   End Sub

   Private Sub initialize()

      ' init tooltips
      tooltips.mainSttAction = Me.sttAction
      tooltips.mainSttInfo = Me.sttInfo

      ' initialize theme
      C1.Win.C1Themes.C1ThemeController.ApplicationTheme = user.settings.getString("themeName", "Office2010Blue")


      ' calculate dpi
      Using graphicsDummy As Graphics = Me.CreateGraphics()
         ' The graphics object is only needed while classDpi is built, and the Using block
         ' disposes it right after.
         dpi = New classDpi(graphicsDummy)
      End Using

      ' set global eras
      ch = Me.chEras

      ' create the wbsettings
      wbSettings = New classWbSettings

      ' create the zoom helper
      wbZoomHelper = New classWbZoomHelper(Me.rcbZoom, Me.rtbZoom, Me.rbZoom)

      ' init tooltips
      tooltips.mainSttAction = Me.sttAction
      tooltips.mainSttInfo = Me.sttInfo

      ' set xbrlspecification
      xbrlSpec = New classXbrlSpecification
      xbrlSpec.refresh()
      ' the url resolver with its file cache, and the measure and data type registries the imports read
      globalInitialize()
      initializeXbrl()

      ' load instance
      instance = New libInstance.classInstance
      ' The demo data fills the instance before the culture and workbooks below read from it.
      loadDemo(instance)

      ' set culture
      CultureInfo.DefaultThreadCurrentCulture = instance.entity.cultureInfo
      CultureInfo.DefaultThreadCurrentUICulture = instance.entity.cultureInfo

      ' create workbooks
      wbContracts = New classWbContracts(Me, instance.contracts)
      ' The workbook's spread control is placed on the form and brought to the front so other
      ' controls do not cover it.
      wbContracts.scContracts.Parent = Me
      wbContracts.scContracts.BringToFront()

      ' set debug era
      Dim era As libInstance.classEras.classEra = Nothing
      ' tryGetEra sets era only when "era_2" exists. Otherwise the workbook's era is left as it
      ' was.
      If instance.eras.tryGetEra(era, "era_2") Then
         wbContracts.era = era
      End If

      ' initialize theme handling
      AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
      themeHelper.rmTheme = Me.rmTheme

      ' re-initialize images
      refreshImages()

      ' initialize ribbonMenu
      initializeRibbonMenu()

      ' the decimals buttons follow the mode, and the button of the mode in force is pressed now
      AddHandler decimalsFormattingChanged, AddressOf _decimalsFormattingChanged
      refreshDecimalsFormatting()

      ' initialize statusbar
      initializeStatusBar()

      ' standaard tabstop op 1
      Me.rbMain.TabIndex = 1

   End Sub

End Class
