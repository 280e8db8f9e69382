' Starts the Windows Forms application by marking the process DPI-aware on newer Windows, setting
' rendering defaults and shared namespace and debug values, then running formMain2.
#Region "Imports"

Imports FarPoint.Win.Spread

Imports libCommon.moduleExtensions
Imports libCommon.moduleSysDebug
Imports libCommon.FiscalStatement
Imports FarPoint.Win.Spread.CellType

#End Region

Module moduleGeneral
    Public iFactTiny As Image
    Declare Function SetProcessDPIAware Lib "user32.dll" Alias _
        "SetProcessDPIAware" () As Boolean

    Sub Main()
        ' SetProcessDPIAware exists only from Windows NT 6 onward, so the version check keeps
        ' older systems from failing on the call.
        If Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6 Then SetProcessDPIAware()

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        debugFlags = &H800
        applicationNamespacePrefix = "jalnovexContractor"
        applicationNamespace = "http://jalnovex.com/contractor"
        applicationUri = New Uri("http://jalnovex.com")
        ' Runs only after the shared values above are set, so the form can read them.
        Application.Run(New formMain2)
    End Sub
End Module
