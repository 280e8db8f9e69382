' Exception types raised by the XBRL classes, each carrying the value that caused it so a handler
' can report it. Some store that value in the base Exception.Data dictionary under a fixed key
' such as "xName" or "contextRef". Others expose it as a public field or property. No constructor
' passes text to the base class, so Message keeps its default, and the detail lives only in Data
' or the member.
Imports System.Xml
Imports clXbrl.classXbrlContext.classSegments
Imports libCommon
Imports System.Xml.Linq


Public Class xNameToLrefConversionException
	Inherits Exception

	Sub New(xName As XName)
		Data.Add("xName", xName)
	End Sub

End Class
Public Class xNameToQNameConversionException
	Inherits Exception

	Sub New(xName As XName)
		Data.Add("xName", xName)
	End Sub
End Class

Public Class taxonomyInvalidException
	Inherits Exception

	''' <summary>
	''' Records the classXbrlSchema.enumState value supplied by the thrower.
	''' </summary>
	Sub New(state As classXbrlSchema.enumState)
		Data.Add("state", state)
	End Sub

End Class
Public Class invalidInstanceSchemaRefException
	Inherits Exception

	''' <summary>
	''' The optional text goes into Data under "customMessage" rather than into Message, and it may
	''' be Nothing.
	''' </summary>
	Sub New(Optional customMessage As String = Nothing)
		Data.Add("customMessage", customMessage)
	End Sub
End Class

Public Class unitMeasureQualifiedNameException
	Inherits Exception

	Sub New(qualifiedName As String)
		Data.Add("qualifiedName", qualifiedName)
	End Sub

End Class

Public Class unitMeasureDuplicateQualifiedNameException
	Inherits Exception

	''' <summary>
	''' Keyed by an XmlQualifiedName object, while unitMeasureQualifiedNameException holds the name
	''' as plain text.
	''' </summary>
	Sub New(xmlQualifiedName As XmlQualifiedName)
		Data.Add("xmlQualifiedName", xmlQualifiedName)

	End Sub

End Class


Public Class unitMeasureMissingException
	Inherits Exception

	Sub New(sQName As String)
		Data.Add("sQName", sQName)
	End Sub

End Class

Public Class scenarioCreationException
	Inherits Exception

	Sub New(xElement As XElement)
		Data.Add("XElement", xElement)
	End Sub
End Class


Public Class segmentCreationException
	Inherits Exception

	Sub New(xElement As XElement)
		Data.Add("XElement", xElement)
	End Sub

End Class

Public Class segmentMemberTypeException
	Inherits Exception

	Sub New(segment As classSegment)
		Data.Add("segment", segment)
	End Sub

End Class

Public Class locatorLabelNotFoundException
	Inherits Exception

	''' <summary>
	''' The label is a settable property rather than a Data entry, so handlers read it directly from
	''' the exception.
	''' </summary>
	Property label As String

	Sub New(newLabel As String)
		label = newLabel
	End Sub
End Class

Public Class resourceNotFoundException
	Inherits Exception

	Property label As String

	Sub New(newlabel As String)
		label = newlabel
	End Sub
End Class

Public Class periodTypeException
	Inherits Exception

	Property periodType() As enumPeriodType
	Sub New(newPeriodType As enumPeriodType)
		periodType = newPeriodType
	End Sub

End Class

Public Class periodStraddleException
	Inherits Exception

	''' <summary>
	''' Holds the period object itself, so a handler can inspect its dates.
	''' </summary>
	Property period() As classXbrlContext.classPeriod
	Sub New(newPeriod As classXbrlContext.classPeriod)
		period = newPeriod
	End Sub

End Class

Public Class unknownPeriodTypeException
	Inherits Exception

	Public type As String

	Sub New(newType As String)
		type = newType
	End Sub

End Class

Public Class periodMissingException
	Inherits Exception

	Public xElement As XElement

	Sub New(newXElement As XElement)
		xElement = newXElement
	End Sub

End Class

Public Class eraNotFoundException
	Inherits Exception

	Public eraId As String

	Sub New(newEraId As String)
		eraId = newEraId
	End Sub

End Class
Public Class eraForContextNotFoundException
	Inherits Exception

	''' <summary>
	''' Holds the context object, not its id, for inspection by the handler.
	''' </summary>
	Public context As clXbrl.classXbrlContext

	Sub New(newContext As classXbrlContext)
		context = newContext
	End Sub
End Class

Public Class eraDoesNotContainContextException
	Inherits Exception

	Public context As clXbrl.classXbrlContext

	Sub New(newContext As classXbrlContext)
		context = newContext
	End Sub
End Class
Public Class contextRefNotFoundException
	Inherits Exception

	Sub New(newContextRef As String)

		Data.Add("contextRef", newContextRef)
	End Sub
End Class

Public Class factIdNotFoundException
	Inherits Exception

	Sub New(id As String)

		Data.Add("id", id)
	End Sub
End Class


Public Class unitNotFoundException
	Inherits Exception

	Sub New(unitRef As String)

		Data.Add("unitRef", unitRef)
	End Sub
End Class

Public Class xmlnsNotFoundException
	Inherits Exception

	Public href As String

	Sub New(newHref As String)
		href = newHref
	End Sub

End Class

Public Class uriToPrefixException
	Inherits Exception

	''' <summary>
	''' Stores the Uri object whose prefix lookup failed, exposed as a public field.
	''' </summary>
	Public uri As Uri

	Sub New(uri As Uri)
		Me.uri = uri
	End Sub
End Class

Public Class hrefToLrefConversionException
	Inherits Exception

	Public Property href As String
	Sub New(href As String)
		Me.href = href
	End Sub

End Class
