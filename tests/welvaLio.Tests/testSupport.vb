Imports System.Runtime.CompilerServices
Imports libCommon
Imports clXBRL

' Tests share the program's module-level state (user settings, the XBRL specification, the
' decimals mode), so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets the globals that welvaLio's Sub Main and formMain2.initialize set before any part runs.
''' </summary>
Public Module testSupport

    Public Sub initializeProgramGlobals()
        If moduleExtensions.applicationNamespace Is Nothing Then
            moduleExtensions.applicationNamespacePrefix = "jalnovexContractor"
            moduleExtensions.applicationNamespace = "http://jalnovex.com/contractor"
            moduleExtensions.applicationUri = New Uri("http://jalnovex.com")
        End If
        ' The modules' initializers read applicationNamespace, so they are touched only after it is set.
        initializeXbrlSpecification()
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub initializeXbrlSpecification()
        If moduleXbrlGeneral.xbrlSpec Is Nothing Then
            moduleXbrlGeneral.xbrlSpec = New classXbrlSpecification
            moduleXbrlGeneral.xbrlSpec.refresh()
        End If
        ' A window an earlier test closed is no parent for the next dialogs.
        If moduleSysGeneral.parentForm IsNot Nothing AndAlso moduleSysGeneral.parentForm.IsDisposed Then moduleSysGeneral.parentForm = Nothing
    End Sub

End Module
