Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    '''   The resources of libInstance (My/Resources.resx): the column definitions of the contracts workbook
    '''   and the svg images (all one blank placeholder for now).
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("libInstance.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        ''' <summary>
        '''   The XML that defines the columns of the contracts workbook (root schedules).
        ''' </summary>
        Friend ReadOnly Property contractScheduleColumns() As String
            Get
                Return ResourceManager.GetString("contractScheduleColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property svgBlank() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBlank", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgBookOpen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgBookOpen", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculateEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculateEdit", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculatedBlank() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedBlank", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculatedEquals() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedEquals", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculatedMinus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedMinus", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCalculatedPlus() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCalculatedPlus", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCancel() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCancel", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgClose() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgClose", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgContracts() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgContracts", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCursorGrabOpen() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorGrabOpen", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCursorPaint() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorPaint", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgCursorTextSelect() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgCursorTextSelect", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgEdit() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgEdit", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgExport() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgExport", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgFormulaEquals() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgFormulaEquals", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgLink() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgLink", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgNew() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgNew", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOk() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOk", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOrientationLandscape() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOrientationLandscape", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgOrientationPortrait() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgOrientationPortrait", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPageSetup() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPageSetup", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPaginated() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPaginated", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPicture() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPicture", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgPrint() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgPrint", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRefresh() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRefresh", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRemove() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRemove", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRibbonMaximize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRibbonMaximize", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgRibbonMinimize() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgRibbonMinimize", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSettings() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSettings", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSortAscending() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSortAscending", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgSortDescending() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgSortDescending", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgUnknown() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgUnknown", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWarning() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWarning", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWarningColored() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWarningColored", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWbCorner() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWbCorner", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgWorkbookAlternatingRows() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgWorkbookAlternatingRows", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property svgZoom() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("svgZoom", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
    End Module
End Namespace
