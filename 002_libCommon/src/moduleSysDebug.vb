''' <summary>
''' Keeps a shared debug flag mask, tests single flags against it, and prints each child control of
''' a form control to the console.
''' </summary>
Public Module moduleSysDebug
    Public debugFlags As Long
    Public Function debugOn(value As enumDebugFlags) As Boolean
        ' Any nonzero bitwise result becomes True; for example, flag 4 against mask 6 gives 4,
        ' which is True.
        Return value And debugFlags
    End Function
    Public Sub listControlsInControl(parent As Windows.Forms.Control)
        Dim c As Object
        For Each c In parent.Controls
            Console.WriteLine("title:{0} type:{1} childIndex:{2}", c.Name, c.GetType(), parent.Controls.GetChildIndex(c))
        Next
    End Sub
End Module
