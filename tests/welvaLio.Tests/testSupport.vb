Imports System.Runtime.CompilerServices
Imports libCommon
Imports clXBRL

' Tests share the program's module-level state (user settings, the XBRL specification, the
' decimals mode), so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets the globals that welvaLio's Sub Main and formMain2.initialize set before any part runs, and
''' the helpers several test classes share.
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

    ''' <summary>The demo instance (moduleTest.loadDemo) on the program's globals.</summary>
    Public Function demoInstance() As libInstance.classInstance
        initializeProgramGlobals()
        Dim instance As New libInstance.classInstance
        libInstance.moduleTest.loadDemo(instance)
        Return instance
    End Function

    ''' <summary>The demo instance and its period era_2.</summary>
    Public Function loadDemoInstance(ByRef era2 As libInstance.classEras.classEra) As libInstance.classInstance
        Dim instance = demoInstance()
        Assert.True(instance.eras.tryGetEra(era2, "era_2"))
        Return instance
    End Function

    Public Iterator Function allControls(parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each child In allControls(c)
                Yield child
            Next
        Next
    End Function

    ''' <summary>Runs act on the first shown form that matches, from within the modal loop that shows it.</summary>
    Public Function whenShown(match As Func(Of Form, Boolean), act As Action(Of Form)) As Timer
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso match(x))
                                   If f Is Nothing Then Return
                                   timer.Stop()
                                   timer.Dispose()
                                   act(f)
                               End Sub
        timer.Start()
        Return timer
    End Function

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
