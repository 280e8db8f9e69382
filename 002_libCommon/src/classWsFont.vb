' Stores the font settings for one worksheet axis and turns them into a System.Drawing.Font.
' Settings come from an XML element (readAttributes), from a comma-separated name=value string
' ([get]), or from setDefault, and writeAttributes stores them back. In getFont, an empty family
' name and a size of -1 both mean "use the worksheet's base font", and the result is scaled by the
' zoom factor. getFontStyle combines each three-state style flag with the base font's own flag.
' suspendUpdate and resumeUpdate bracket a batch of property changes so listeners are not notified
' for each one.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Font settings of a worksheet axis. Property setters raise PropertyChanged unless updates are
''' suspended. Constructors and readAttributes write the backing fields and raise nothing.
''' </summary>
Public Class classWsFont
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' getFont uses this axis's worksheet for its fallback font and zoom factor, so the axis and
    ''' its worksheet must be set before getFont is called without arguments.
    ''' </summary>
    Public wsAxis As classWsAxis
    ''' <summary>
    ''' While True, NotifyPropertyChanged raises nothing. Only resumeUpdate clears it.
    ''' </summary>
    Dim updateSuspended As Boolean

    Private _fontFamilyName As String
    Public Property fontFamilyName As String
        Get
            Return _fontFamilyName
        End Get
        Set(value As String)
            _fontFamilyName = value
            NotifyPropertyChanged("fontFamilyName")
        End Set
    End Property

    ''' <summary>
    ''' A value of -1 is the "inherit" marker that getFont replaces with the base font's size. Any
    ''' other value, including 0, is used as an explicit size.
    ''' </summary>
    Private _fontSize As Single
    Public Property fontSize As Single
        Get
            Return _fontSize
        End Get
        Set(value As Single)
            _fontSize = value
            NotifyPropertyChanged("fontSize")
        End Set
    End Property

    Private _fontBold As superState
    Public Property fontBold As superState
        Get
            Return _fontBold
        End Get
        Set(value As superState)
            _fontBold = value
            NotifyPropertyChanged("fontBold")
        End Set
    End Property

    Private _fontUnderline As superState
    Public Property fontUnderline As superState
        Get
            Return _fontUnderline
        End Get
        Set(value As superState)
            _fontUnderline = value
            NotifyPropertyChanged("fontUnderline")
        End Set
    End Property

    Private _fontItalic As superState
    Public Property fontItalic As superState
        Get
            Return _fontItalic
        End Get
        Set(value As superState)
            _fontItalic = value
            NotifyPropertyChanged("fontItalic")
        End Set
    End Property

    Private _fontStrikeout As superState
    Public Property fontStrikeout As superState
        Get
            Return _fontStrikeout
        End Get
        Set(value As superState)
            _fontStrikeout = value
            NotifyPropertyChanged("fontStrikeout")
        End Set
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Loads every setting through readAttributes, which writes backing fields, so construction
    ''' raises no PropertyChanged.
    ''' </summary>
    Sub New(ByVal wsAxis As classWsAxis, ByVal xe As XElement)
        Me.wsAxis = wsAxis
        readAttributes(xe)
    End Sub
    ''' <summary>
    ''' Assigns backing fields directly so that no PropertyChanged events are raised.
    ''' </summary>
    Sub New(ByVal wsAxis As classWsAxis, ByVal newFontFamilyName As String, ByVal newFontSize As Single, ByVal newFontBold As superState, ByVal newFontItalic As superState, ByVal newFontUnderline As superState,
                                         ByVal newFontStrikeout As superState)
        Me.wsAxis = wsAxis
        Me._fontFamilyName = newFontFamilyName
        Me._fontSize = newFontSize
        Me._fontBold = newFontBold
        Me._fontItalic = newFontItalic
        Me._fontUnderline = newFontUnderline
        Me._fontStrikeout = newFontStrikeout

    End Sub
    Sub New(ByVal wsAxis As classWsAxis)
        Me.wsAxis = wsAxis
        ' setDefault's style assignments go through the property setters. No handler can be
        ' attached before the constructor returns, so those events reach no one.
        setDefault()
    End Sub
    ''' <summary>
    ''' Starts from the defaults (inherited name and size, all styles false). Each recognised
    ''' name=value item then overrides one setting. Unknown names and items without "=" are ignored.
    ''' </summary>
    Public Shared Function [get](ByVal wsAxis As classWsAxis, ByVal attributes As String) As classWsFont
        Dim wsFont As New classWsFont(wsAxis)
        For Each item As String In attributes.Split(","c)
            Dim newTuple As Tuple(Of String, String) = getPropertyNameAndValue(item)
            Select Case newTuple.Item1
                Case "fontFamilyName"
                    wsFont.fontFamilyName = newTuple.Item2
                Case "fontSize"
                    Dim newValue As Single = -1
                    If Single.TryParse(newTuple.Item2, newValue) Then
                        ' Only values passing between(value, 2, 120) are kept. For example,
                        ' "fontSize=300" or "fontSize=abc" leaves the size at -1, so getFont
                        ' inherits the base size.
                        If between(newValue, 2, 120) Then
                            wsFont.fontSize = newValue
                        End If
                    End If
                Case "fontBold"
                    ' Each style value is handed to superState.trySet with enumSuperState.default
                    ' as the fallback.
                    superState.trySet(wsFont.fontBold, newTuple.Item2, superState.enumSuperState.default)
                Case "fontItalic"
                    superState.trySet(wsFont.fontItalic, newTuple.Item2, superState.enumSuperState.default)
                Case "fontUnderline"
                    superState.trySet(wsFont.fontUnderline, newTuple.Item2, superState.enumSuperState.default)
                Case "fontStrikeout"
                    superState.trySet(wsFont.fontStrikeout, newTuple.Item2, superState.enumSuperState.default)
            End Select
        Next

        Return wsFont
    End Function
    ''' <summary>
    ''' Splits at the first "=" only, so the value may contain further "=". For example, " fontSize
    ''' = 12 " gives ("fontSize", "12"). Without "=", idx is -1: the name stays Nothing and the
    ''' value becomes the whole trimmed item, which matches no Case in [get].
    ''' </summary>
    Private Shared Function getPropertyNameAndValue(ByVal item As String) As Tuple(Of String, String)
        Dim name As String = Nothing
        Dim value As String = Nothing
        Dim idx As Integer = item.IndexOf("=")
        If idx > -1 Then
            name = item.Substring(0, idx).Trim
        End If
        value = item.Substring(idx + 1).Trim
        Return New Tuple(Of String, String)(name, value)
    End Function
    ''' <summary>
    ''' A zoomFactor of -1 means "use the worksheet's zoom". For example, with an inherited size, a
    ''' 10 pt base font and zoom 1.5, the new font is 15 pt; with fontSize 8 it is 12 pt. The style
    ''' comes from getFontStyle against the same base font.
    ''' </summary>
    Public Function getFont(Optional ByVal baseFont As Font = Nothing, Optional ByVal zoomFactor As Single = -1) As Font
        If IsNothing(baseFont) Then baseFont = wsAxis.worksheet.font
        If zoomFactor = -1 Then zoomFactor = wsAxis.worksheet.zoomFactor
        Dim newFontName As String
        If String.IsNullOrEmpty(Me.fontFamilyName) Then
            newFontName = baseFont.FontFamily.Name
        Else
            newFontName = Me.fontFamilyName
        End If

        Dim newFontSize As Single
        If Me.fontSize = -1 Then
            newFontSize = baseFont.Size * zoomFactor
        Else
            newFontSize = Me.fontSize * zoomFactor
        End If

        Return New Font(newFontName, newFontSize, getFontStyle(baseFont))
    End Function
    Public Function getFontStyle(ByVal baseFont As Font) As FontStyle
        ' Starts from Regular, and each of the four styles is then set or cleared independently.
        Dim fontStyle As FontStyle = System.Drawing.FontStyle.Regular
        setFontStyle(fontStyle, fontBold, baseFont.Bold, System.Drawing.FontStyle.Bold)
        setFontStyle(fontStyle, fontItalic, baseFont.Italic, System.Drawing.FontStyle.Italic)
        setFontStyle(fontStyle, fontUnderline, baseFont.Underline, System.Drawing.FontStyle.Underline)
        setFontStyle(fontStyle, fontStrikeout, baseFont.Strikeout, System.Drawing.FontStyle.Strikeout)
        Return fontStyle
    End Function

    Private Sub setFontStyle(ByRef fontStyle As FontStyle, ByVal XBRLFontStyleValue As superState, ByVal baseFontStyleFlag As Boolean, ByVal fontStyleProperty As FontStyle)
        ' The superState decides through isTrue, given the base font's flag for this style and
        ' False. The result either ORs the style bit in or masks it out.
        If XBRLFontStyleValue.isTrue(baseFontStyleFlag, False) Then
            fontStyle = fontStyle Or fontStyleProperty
        Else
            fontStyle = fontStyle And Not fontStyleProperty
        End If
    End Sub
    ''' <summary>
    ''' CallerMemberName fills the name only when it is omitted. Every setter here passes its
    ''' property name explicitly.
    ''' </summary>
    Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        If Not updateSuspended Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
    ''' <summary>
    ''' Writes the settings onto xe. readAttributes reads them back.
    ''' </summary>
    Public Sub writeAttributes(ByVal xe As XElement)
        ' Styles are written against enumSuperState.default. readAttributes, however, uses
        ' enumSuperState.false when an attribute is absent.
        xmlSetAttributeString(xe, applicationNamespace + "fontFamilyName", fontFamilyName, "")
        xmlSetAttributeSingle(xe, applicationNamespace + "fontSize", fontSize, 0F)
        xmlSetAttributeSuperState(xe, applicationNamespace + "fontBold", fontBold, superState.enumSuperState.default, False)
        xmlSetAttributeSuperState(xe, applicationNamespace + "fontItalic", fontItalic, superState.enumSuperState.default, False)
        xmlSetAttributeSuperState(xe, applicationNamespace + "fontUnderline", fontUnderline, superState.enumSuperState.default, False)
        xmlSetAttributeSuperState(xe, applicationNamespace + "fontStrikeout", fontStrikeout, superState.enumSuperState.default, False)
    End Sub
    Public Sub readAttributes(ByVal xe As XElement)
        ' Writes backing fields only, so loading raises no PropertyChanged. A missing fontSize
        ' becomes 0, not the -1 inherit marker, so getFont would use 0 times zoom.
        Me._fontFamilyName = xmlGetAttributeString(xe.Attribute(applicationNamespace + "fontFamilyName"), "")
        Me._fontSize = xmlGetAttributeSingle(xe.Attribute(applicationNamespace + "fontSize"), 0F)
        Me._fontBold = xmlGetAttributeSuperState(xe.Attribute(applicationNamespace + "fontBold"), superState.enumSuperState.false)
        Me._fontItalic = xmlGetAttributeSuperState(xe.Attribute(applicationNamespace + "fontItalic"), superState.enumSuperState.false)
        Me._fontUnderline = xmlGetAttributeSuperState(xe.Attribute(applicationNamespace + "fontUnderline"), superState.enumSuperState.false)
        Me._fontStrikeout = xmlGetAttributeSuperState(xe.Attribute(applicationNamespace + "fontStrikeout"), superState.enumSuperState.false)
    End Sub
    ''' <summary>
    ''' Nothing and -1 make getFont fall back on the base font's family and size. The style lines
    ''' use the setters and therefore notify listeners unless updates are suspended.
    ''' </summary>
    Private Sub setDefault()
        Me._fontFamilyName = Nothing
        Me._fontSize = -1
        Me.fontBold = New superState(superState.enumSuperState.false)
        Me.fontItalic = New superState(superState.enumSuperState.false)
        Me.fontUnderline = New superState(superState.enumSuperState.false)
        Me.fontStrikeout = New superState(superState.enumSuperState.false)
    End Sub
    Sub suspendUpdate()
        Me.updateSuspended = True
    End Sub
    ''' <summary>
    ''' Changes made while suspended are not replayed. At most one event, named "resumeUpdate", is
    ''' raised, so listeners must treat that name as "everything may have changed".
    ''' </summary>
    Sub resumeUpdate(Optional ByVal firePropertyChangedEvent As Boolean = False)
        Me.updateSuspended = False
        If firePropertyChangedEvent Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("resumeUpdate"))
        End If
    End Sub
End Class
