' Stand-in for ComponentOne Ribbon, classic namespace C1.Win.C1Ribbon (not the vendor's code), written from this
' project's calls: the C1RibbonForm base of formContracts (with VisualStyleHolder) and four orphan RibbonButtons
' created in formMain2's designer.
Imports System.ComponentModel

Namespace C1.Win.C1Ribbon

    Public Enum VisualStyle
        Custom
        Office2007Blue
        Office2010Blue
    End Enum

    Public Class C1RibbonForm : Inherits Form
        Public Property VisualStyleHolder As VisualStyle = VisualStyle.Custom
    End Class

    <ToolboxItem(False)>
    Public Class RibbonButton : Inherits Component
        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property SmallImage As Image
    End Class
End Namespace
