' Collects schema validation events. validationEventHandler is the delegate handed to schema
' loading or Validate calls, and each event it receives goes through add, which sets the error or
' warning flag and appends the event to log. When itemLogger is set, each event is also copied to
' it, so a caller can refresh it for each item and see only that item's events while log keeps
' them all.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Xml.XPath

Public Class xmlValidationEventLogger
    Public Property hasErrors As Boolean
    Public Property hasWarnings As Boolean
    Public ReadOnly Property isOk As Boolean
        Get
            ' A run that produced only warnings still reports isOk as False.
            Return Not (hasErrors Or hasWarnings)
        End Get
    End Property

    Public Property log As New List(Of System.Xml.Schema.ValidationEventArgs)
    Public Property itemLogger As xmlValidationEventLogger

    ''' <summary>
    ''' The delegate is created once for each instance, so the same reference works for both
    ''' AddHandler and RemoveHandler.
    ''' </summary>
    Public validationEventHandler As ValidationEventHandler = New ValidationEventHandler(AddressOf _validationEventHandler)

    Public Sub add(validationEventArgs As ValidationEventArgs)
        If validationEventArgs.Severity = Xml.Schema.XmlSeverityType.Error Then hasErrors = True
        If validationEventArgs.Severity = Xml.Schema.XmlSeverityType.Warning Then hasWarnings = True
        log.Add(validationEventArgs)
    End Sub

    Public Sub clear()
        hasErrors = False
        hasWarnings = False
        log = New List(Of System.Xml.Schema.ValidationEventArgs)
        itemLogger = Nothing
    End Sub

    Public Sub refreshItemLogger()
        itemLogger = New xmlValidationEventLogger
    End Sub

    Public Sub listErrors()
        For Each validationEventArgs As ValidationEventArgs In log
            Console.WriteLine("{0} {1}", validationEventArgs.Severity, validationEventArgs.Message)
        Next
    End Sub

    Private Sub _validationEventHandler(sender As Object, e As System.Xml.Schema.ValidationEventArgs)
        add(e)
        If Not itemLogger Is Nothing Then itemLogger.add(e)
    End Sub

End Class
