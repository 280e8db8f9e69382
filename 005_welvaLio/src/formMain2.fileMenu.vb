Imports System.Math
Imports System.Text.RegularExpressions
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win
Imports C1.Win.C1Command
Imports C1.Win.C1SuperTooltip
Imports EX = clXBRL.ExceptionManager
Imports VS = libCommon.VisualStyles
Imports dtl = welvaLio.Datatable_Lists
Imports fpu = libInstance.fpUtils
Imports mdt = libInstance.modDaten
Imports mtx = welvaLio.modMatrix
Imports muc = welvaLio.modUserControl
Imports mup = libInstance.modUnderlay
Imports pb = welvaLio.My.Resources.Bilder
Imports pzUtils = welvaLio.Application.Utils
Imports sdt = welvaLio.subDeclarations
Imports sm = welvaLio.subMain
Imports mt = welvaLio.modTools

Partial Public Class formMain2
	Inherits C1.Win.Ribbon.C1RibbonForm

#Region "Ribbontabs"

	''' <summary>
	''' Each of these seven handlers passes the shown instance and one action to tryAction, then
	''' hands whatever it returns to showInstance, which decides whether anything on screen changes.
	''' </summary>
	Private Async Sub RAMFileNew_Click(sender As Object, e As EventArgs) Handles RAMFileNew.Click
		' Await keeps the form responsive while tryAction runs, and the rest of the handler
		' resumes on the UI thread, so showInstance can touch the controls.
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.new))
	End Sub

	Private Async Sub RAMFileOpen_Click(sender As Object, e As EventArgs) Handles RAMFileOpen.Click
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.open))
	End Sub

	Private Async Sub RAMFileSave_Click(sender As Object, e As EventArgs) Handles RAMFileSave.Click
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.save))
	End Sub

	Private Async Sub RAMFileSaveAs_Click(sender As Object, e As EventArgs) Handles RAMFileSaveAs.Click
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.saveAs))
	End Sub

	Private Async Sub RAMFileClose_Click(sender As Object, e As EventArgs) Handles RAMFileClose.Click
		' If tryAction returns Nothing here, showInstance replaces it with a new empty instance
		' rather than leaving the field empty.
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.close))
	End Sub

	Private Async Sub RAMImportFile_Click(sender As Object, e As EventArgs) Handles RAMImportFile.Click
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.importFile))
	End Sub

	Private Async Sub RAMImportWeb_Click(sender As Object, e As EventArgs) Handles RAMImportWeb.Click
		showInstance(Await libInstance.classInstanceFileHelper.tryAction(instance, libInstance.classInstanceFileHelper.enumAction.importWeb))
	End Sub

	''' <summary>
	''' Shows the instance a file command left as initialize does: the entity's culture, the
	''' workbook on its contracts and era_2. Close leaves no instance, so an empty one is shown.
	''' </summary>
	Private Sub showInstance(newInstance As libInstance.classInstance)
		' Save, Save As and a cancelled or failed command return the instance already shown.
		If newInstance Is instance Then Return
		' The New is evaluated only when newInstance is Nothing, so from here on instance is never
		' Nothing and the lines below can read its entity, contracts and eras.
		instance = If(newInstance, New libInstance.classInstance)

		' These are the process-wide defaults, set the same way initialize sets them, so threads
		' that have no explicit culture follow the new entity's culture.
		System.Globalization.CultureInfo.DefaultThreadCurrentCulture = instance.entity.cultureInfo
		System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = instance.entity.cultureInfo
		wbContracts.contracts = instance.contracts

		' An instance without era_2 shows its forever era, so no rows of the old instance stay.
		Dim era As libInstance.classEras.classEra = Nothing
		' forever is looked up only when era_2 is missing, and the result of that second lookup is
		' not checked, so the workbook gets whatever era the lookup leaves.
		If Not instance.eras.tryGetEra(era, "era_2") Then instance.eras.tryGetEra(era, "forever")
		' Unlike initialize, which sets the era only when era_2 exists, this always assigns it.
		wbContracts.era = era
	End Sub


#End Region

#Region "UI"

#End Region

End Class
