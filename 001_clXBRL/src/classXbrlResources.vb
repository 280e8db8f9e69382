' Holds the grouping containers that the merge routines of classXbrlResources fill while reading
' one link. Each pairs a grouping key with the list of locators, arcs or resources that share it.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.XPath
Partial Public Class classXbrlResources

    ''' <summary>
    ''' Groups locators by the absolute href they point to; the constructor takes only the key and
    ''' starts with an empty list.
    ''' </summary>
    Public Class classLocTemp
        Public Property href As String
        Public Property children As List(Of classXbrlLinkbase.classXbrlLink.classXbrlLocs.classXbrlLoc)
        Public Sub New(href As String)
            Me.children = New List(Of classXbrlLinkbase.classXbrlLink.classXbrlLocs.classXbrlLoc)
            Me.href = href
        End Sub
    End Class
    ''' <summary>
    ''' Groups arcs by their from label, copied from the arc passed in; the constructor does not add
    ''' that arc to children, so the caller must add it.
    ''' </summary>
    Public Class classArcTemp
        Public Property from As String
        Public Property children As List(Of classXbrlLinkbase.classXbrlLink.classXbrlArc)
        Public Sub New(arc As classXbrlLinkbase.classXbrlLink.classXbrlArc)
            Me.children = New List(Of classXbrlLinkbase.classXbrlLink.classXbrlArc)
            Me.from = arc.from
        End Sub
    End Class
    ''' <summary>
    ''' Groups resources by label in the same way; the caller adds the first resource to children
    ''' after construction.
    ''' </summary>
    Public Class classResourceTemp
        Public Property label As String
        Public Property children As List(Of classXbrlLinkbase.classXbrlLink.classXbrlResource)
        Public Sub New(resource As classXbrlLinkbase.classXbrlLink.classXbrlResource)
            Me.children = New List(Of classXbrlLinkbase.classXbrlLink.classXbrlResource)
            Me.label = resource.label
        End Sub
    End Class
End Class
