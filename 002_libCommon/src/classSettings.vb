' Holds named settings as the child elements of one root XElement, and looks each key up as a
' child name in the root's namespace (ns + key). The xElement property creates an empty root from
' ns and localName when none exists, and assigning a non-null element copies that element's name
' back into ns and localName, so the two stay in step. The settings string turns the root into
' text with ToString and back with Parse, and falls back to an empty root when parsing fails.
' Getters and setValue overloads pass the root to shared xml helpers, and setValue raises
' settingChanged only when the helper returns True and updates are not suspended.
Imports System.Drawing

Public Class classSettings

    ''' <summary>
    ''' While True, setValue still writes values but raises no settingChanged. There is no nesting
    ''' count, so one resumeUpdate undoes any number of suspendUpdate calls.
    ''' </summary>
    Dim updateSuspended As Boolean = False

    ''' <summary>
    ''' The local name of an XELement representing the settings
    ''' </summary>
    ''' <returns></returns>
    Public Property localName As String = ""

    ''' <summary>
    ''' Namespace of the root XElement
    ''' </summary>
    ''' <returns></returns>
    Public Property ns As XNamespace = Nothing

    ''' <summary>
    ''' Serialized XElement representing the settings
    ''' </summary>
    ''' <returns></returns>
    Public Property settings As String
        Get
            ' Reading goes through the xElement getter, so an instance that has no element still
            ' serializes an empty root.
            Return xElement.ToString
        End Get
        Set(value As String)
            Try
                ' The parsed element goes through the xElement setter, so ns and localName become
                ' the parsed root's name and replace any name given earlier.
                xElement = XElement.Parse(value)
            Catch ex As Exception
                ' The fallback uses the current ns and localName, which is why they must already
                ' be set before settings is assigned.
                xElement = New XElement(ns + localName)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Backing XElement for the settings
    ''' </summary>
    ''' <returns></returns>
    Public Property xElement As XElement
        Get
            ' The root is created only when it is first needed, so getters and setters never see
            ' Nothing here.
            If IsNothing(_xElement) Then
                _xElement = New XElement(ns + localName)
            End If
            Return _xElement
        End Get
        Set(value As XElement)
            ' Assigning Nothing drops every stored child but keeps the current name for the new
            ' empty root.
            If IsNothing(value) Then
                _xElement = New XElement(ns + localName)
            Else
                ' Every key lookup joins this namespace with the key. For a root {urn:a}cfg,
                ' getBoolean("x") looks for {urn:a}x, so children stored in another namespace are
                ' not found.
                ns = value.Name.Namespace
                localName = value.Name.LocalName
                _xElement = value
            End If
        End Set
    End Property
    Dim _xElement As XElement

    ''' <summary>
    ''' Raised whenever a setting gets created or updated
    ''' </summary>
    Public Event settingChanged As EventHandler(Of userSettingEventArgs)

    ''' <summary>
    ''' Creates an instance from the provided xElement
    ''' </summary>
    ''' <param name="xElement"></param>
    Sub New(xElement As XElement)
        Me.xElement = xElement
    End Sub

    ''' <summary>
    ''' Creates an instance with a new element with the supplied name
    ''' </summary>
    ''' <param name="xName"></param>
    Sub New(xName As XName)
        ' This assigns through the property setter, so ns and localName are taken from xName.
        xElement = New XElement(xName)
    End Sub

    ''' <summary>
    ''' Creates an instance from the provided name and settings
    ''' </summary>
    ''' <param name="xName"></param>
    ''' <param name="settings"></param>
    Sub New(xName As XName, settings As String)
        ' ns and localName are set first so that a settings string that fails to parse still
        ' yields a root with this name.
        Me.ns = xName.Namespace
        Me.localName = xName.LocalName
        Me.settings = settings
    End Sub


    Public Sub suspendUpdate()
        updateSuspended = True
    End Sub

    Public Sub resumeUpdate()
        updateSuspended = False
    End Sub

    ''' <summary>
    ''' Gets a boolean value for the key provided, returning the default (optional, default false) if not found or is invalid type
    ''' </summary>
    ''' <param name="localName"></param>
    ''' <param name="default"></param>
    ''' <returns></returns>
    Public Function getBoolean(localName As String, Optional ByVal [default] As Boolean = False) As Boolean
        Return xmlGetElementValueBoolean(xElement, ns + localName, [default])
    End Function

    ''' <summary>
    ''' A default of Nothing for a value type is that type's zero value: 0 here, 0.0 for Double, 0D
    ''' for Decimal, Color.Empty for Color, and Date.MinValue for Date.
    ''' </summary>
    Public Function getInteger(localName As String, Optional ByVal [default] As Integer = Nothing) As Integer
        Return xmlGetElementValueInteger(xElement, ns + localName, [default])
    End Function

    Public Function getDouble(localName As String, Optional ByVal [default] As Double = Nothing) As Double
        Return xmlGetElementValueDouble(xElement, ns + localName, [default])
    End Function

    Public Function getDecimal(localName As String, Optional ByVal [default] As Decimal = Nothing) As Decimal
        Return xmlGetElementValueDecimal(xElement, ns + localName, [default])
    End Function

    Public Function getNullableDecimal(localName As String, Optional ByVal [default] As Decimal? = Nothing) As Decimal?
        Return xmlGetElementValueNullableDecimal(xElement, ns + localName, [default])
    End Function

    Public Function getString(localName As String, Optional ByVal [default] As String = Nothing) As String
        Return xmlGetElementValueString(xElement, ns + localName, [default])
    End Function

    Public Function getNonEmptyString(localName As String, Optional ByVal [default] As String = Nothing, Optional nullStringReplacement As String = " ") As String
        Return xmlGetElementValueNonEmptyString(xElement, ns + localName, [default], nullStringReplacement)
    End Function

    Public Function getColor(localName As String, Optional ByVal [default] As Color = Nothing) As Color
        Return xmlGetElementValueColor(xElement, ns + localName, [default])
    End Function

    Public Function getDate(localName As String, Optional ByVal [default] As Date = Nothing) As Date
        Return xmlGetElementValueDate(xElement, ns + localName, [default])
    End Function

    ''' <summary>
    ''' The result type is Date and not Date?, so a missing value comes back as Date.MinValue and
    ''' cannot be told apart from a stored MinValue.
    ''' </summary>
    Public Function getNullableDate(localName As String, Optional ByVal [default] As Date? = Nothing) As Date
        Return xmlGetElementValueNullableDate(xElement, ns + localName, [default]).GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Atempts to set a value for the provided key. The value is updated if required, a setting created if missing. RaisesEvent settingChanged if an update occured.
    ''' </summary>
    ''' <param name="localName"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setValue(localName As String, value As Boolean)
        ' The event fires only when the helper returns True and updates are not suspended. Writes
        ' made while suspended are never announced later.
        If xmlSetElementValue(xElement, ns + localName, value, False, False) AndAlso Not updateSuspended Then
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value))
        End If
    End Sub

    Public Sub setValue(localName As String, value As Integer)
        If xmlSetElementValue(xElement, ns + localName, value, False, 0) AndAlso Not updateSuspended Then
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value))
        End If
    End Sub

    Public Sub setValue(localName As String, value As Double)
        If xmlSetElementValue(xElement, ns + localName, value, False, 0.0) AndAlso Not updateSuspended Then
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value))
        End If
    End Sub

    Public Sub setValue(localName As String, value As Decimal)
        If xmlSetElementValue(xElement, ns + localName, value, False, 0D) AndAlso Not updateSuspended Then
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value))
        End If
    End Sub

    Public Sub setValue(localName As String, value As Decimal?)
        If xmlSetElementValue(xElement, ns + localName, value, False, Nothing) AndAlso Not updateSuspended Then
            ' Nullable ToString gives an empty string when there is no value, so the event carries
            ' "" for a Nothing setting.
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value.ToString))
        End If
    End Sub

    Public Sub setValue(localName As String, value As String)
        If xmlSetElementValue(xElement, ns + localName, value, False, Nothing) AndAlso Not updateSuspended Then
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value))
        End If
    End Sub

    Public Sub setValue(localName As String, value As Color)
        If xmlSetElementValue(xElement, ns + localName, value, False, Nothing) AndAlso Not updateSuspended Then
            ' The event carries the colour as an ARGB integer, for example -65536 for opaque red.
            RaiseEvent settingChanged(Me, New userSettingEventArgs(localName, value.ToArgb))
        End If
    End Sub

    Public Function tryGetSetting(localName As String, ByRef value As String, Optional ByVal [default] As String = Nothing) As Boolean
        ' Only direct children are searched, and the first child with a matching name wins.
        Dim setting As XElement = xElement.Element(ns + localName)
        If setting Is Nothing Then
            ' A missing key returns False and the default value, so callers can tell an absent key
            ' from an empty one.
            value = [default]
            Return False
        Else
            value = setting.Value
            Return True
        End If
    End Function

    Public Function tryGet(localName As String, ByRef value As Boolean, Optional [default] As String = Nothing) As Boolean
        Dim setting As XElement = xElement.Element(ns + localName)
        If setting Is Nothing Then
            ' With no default the result is False. Otherwise the default text goes through CBool,
            ' so text such as "yes" throws InvalidCastException.
            value = [default] IsNot Nothing AndAlso CBool([default])
            Return False
        Else
            ' The return value reports that the key exists, not its truth: a stored "False" gives
            ' value False and returns True.
            value = CBool(setting.Value)
            Return True
        End If
    End Function

End Class
