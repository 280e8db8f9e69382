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


#End Region

#Region "UI"

#End Region

End Class
