''' <summary>
''' Exception that exposes an axis item type and an XBRL arc as public properties, both set from its
''' constructor arguments, for handlers to inspect.
''' </summary>
Public Class arcToAxisConversionException : Inherits System.Exception

    Public Property type As classStatements.classStatement.classAxes.classAxisItem.enumType
    Public Property arc As clXBRL.classXbrlLinkbase.classXbrlLink.classXbrlArc

    Public Sub New(newType As classStatements.classStatement.classAxes.classAxisItem.enumType, newArc As clXBRL.classXbrlLinkbase.classXbrlLink.classXbrlArc)
        MyBase.New()
        Me.type = newType
        Me.arc = newArc

    End Sub

End Class
