Imports System.ComponentModel
Imports C1.Win.C1SuperTooltip

''' <summary>
''' The application's tooltips: the two main super tooltips (info tooltips say what something means,
''' action tooltips what it does), their settings, the images that tooltip text refers to as
''' res://name, and the building of tooltip text.
''' </summary>
Public Class classToolTips

    Private themeHelper As classThemeHelper

    ''' <summary>
    ''' When True, callers write a short description after each status image in a tooltip.
    ''' </summary>
    Public Property showImageDescriptions As Boolean = False

    Private _mainSttInfo As C1SuperTooltip
    Public Property mainSttInfo As C1SuperTooltip
        Get
            Return _mainSttInfo
        End Get
        Set(value As C1SuperTooltip)
            _mainSttInfo = value
            refreshToolTip(_mainSttInfo, settings, enumTooltipType.info)
        End Set
    End Property

    Private _mainSttAction As C1SuperTooltip
    Public Property mainSttAction As C1SuperTooltip
        Get
            Return _mainSttAction
        End Get
        Set(value As C1SuperTooltip)
            _mainSttAction = value
            refreshToolTip(_mainSttAction, settings, enumTooltipType.action)
        End Set
    End Property

    Private _settings As classSettings
    ''' <summary>
    ''' The settings in force; read from the user settings on first use.
    ''' </summary>
    Public Property settings As classSettings
        Get
            If _settings Is Nothing Then _settings = classSettings.load()
            Return _settings
        End Get
        Set(value As classSettings)
            _settings = value
        End Set
    End Property

    ''' <summary>
    ''' Names that tooltip text uses as res://name, and the image resource of each.
    ''' </summary>
    Private Shared ReadOnly Property toolTipImages As Dictionary(Of String, Byte())
        Get
            Return New Dictionary(Of String, Byte()) From {
                {"info", My.Resources.svgInfo},
                {"action", My.Resources.svgAction},
                {"financials", My.Resources.svgFinancials},
                {"workbook", My.Resources.svgWorkbook},
                {"locked", My.Resources.svgLocked},
                {"debit", My.Resources.svgBalanceDebit},
                {"credit", My.Resources.svgBalanceCredit},
                {"forced", My.Resources.svgForced},
                {"calculated", My.Resources.svgCalculatedEquals},
                {"arrowClick", My.Resources.svgArrowClick},
                {"selectable", My.Resources.svgSelected},
                {"warning", My.Resources.svgWarning}}
        End Get
    End Property

    Public Sub New(themeHelper As classThemeHelper)
        Me.themeHelper = themeHelper
    End Sub

    ''' <summary>
    ''' Applies the settings and the theme's images to the two main tooltips again.
    ''' </summary>
    Public Sub refresh()
        refreshToolTip(mainSttInfo, settings, enumTooltipType.info)
        refreshToolTip(mainSttAction, settings, enumTooltipType.action)
    End Sub

    ''' <summary>
    ''' Applies the info or action part of toolTipSettings (Nothing: the settings in force) to stt and
    ''' loads the images. With enumTooltipType.unknown only the images are loaded.
    ''' </summary>
    Public Sub refreshToolTip(stt As C1SuperTooltip, toolTipSettings As classSettings, tooltipType As enumTooltipType)
        If stt Is Nothing Then Exit Sub
        If toolTipSettings Is Nothing Then toolTipSettings = settings
        Select Case tooltipType
            Case enumTooltipType.info
                toolTipSettings.update(stt, Nothing)
            Case enumTooltipType.action
                toolTipSettings.update(Nothing, stt)
        End Select
        refreshToolTipImages(stt)
    End Sub

    ''' <summary>
    ''' Loads the tooltip images into stt, drawn in the theme's text colour.
    ''' </summary>
    Public Sub refreshToolTipImages(stt As C1SuperTooltip)
        If stt Is Nothing Then Exit Sub
        Dim textColor As Color = getThemeColor("C1TreeView\Palette\Colors\DefaultNodeForeColor", Nothing, Nothing)
        stt.Images.Clear()
        Using v As New classVectorGraphics
            For Each item In toolTipImages
                stt.Images.Add(New ImageEntry(item.Key, v.getResourceImage(item.Value, defaultTooltipsImageSizeInTwips, textColor)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Hides whichever main tooltip is showing.
    ''' </summary>
    Public Sub hide()
        If mainSttInfo IsNot Nothing Then mainSttInfo.Hide()
        If mainSttAction IsNot Nothing Then mainSttAction.Hide()
    End Sub

#Region "tooltip text"

    ''' <summary>
    ''' A table of header/value rows with bold headers, e.g. for a title made of several parts.
    ''' </summary>
    Public Function getToolTipText(ParamArray values As (header As String, value As String)()) As String
        If values Is Nothing OrElse values.Length = 0 Then Return ""
        Dim sb As New Text.StringBuilder
        sb.Append("<table>")
        For Each v In values
            sb.Append("<tr><td><b>").Append(v.header).Append("</b></td><td>").Append(v.value).Append("</td></tr>")
        Next
        sb.Append("</table>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Tooltip text in up to four parts separated by lines: the header with the headerImage icon, the
    ''' body, a table of header/value rows and a footer line. The footer holds imagesSecond (an image
    ''' name, or markup) followed by imagesFirst (markup: status images, text). Empty parts are left
    ''' out.
    ''' </summary>
    Public Function getToolTipText(header As String,
                                   body As String,
                                   values As (header As String, value As String)(),
                                   imagesFirst As String,
                                   Optional headerImage As String = Nothing,
                                   Optional imagesSecond As String = Nothing) As String
        Const separator As String = "<parm><hr noshade size=1 style='margin:2' color=darker></parm>"
        Dim sb As New Text.StringBuilder

        sb.Append("<table><tr>")
        If Not String.IsNullOrEmpty(headerImage) Then sb.Append("<td><parm>").Append(getImageTag(headerImage)).Append("</parm></td>")
        sb.Append("<td><b><parm>").Append(header).Append("</parm></b></td></tr></table>")

        If Not String.IsNullOrEmpty(body) Then
            sb.Append(separator)
            sb.Append("<div style='margin:1 12'><parm>").Append(body).Append("</parm></div>")
        End If

        If values IsNot Nothing AndAlso values.Length > 0 Then
            sb.Append(separator)
            sb.Append(getToolTipText(values))
        End If

        If Not String.IsNullOrEmpty(imagesFirst) OrElse Not String.IsNullOrEmpty(imagesSecond) Then
            sb.Append(separator)
            sb.Append("<table><tr>")
            If Not String.IsNullOrEmpty(imagesSecond) Then sb.Append("<td><parm>").Append(getImageTag(imagesSecond)).Append("</parm></td>")
            If Not String.IsNullOrEmpty(imagesFirst) Then sb.Append("<td><parm>").Append(imagesFirst).Append("</parm></td>")
            sb.Append("</tr></table>")
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' An image name becomes an img tag for res://name; markup is passed on as it is.
    ''' </summary>
    Private Shared Function getImageTag(image As String) As String
        If image.Contains("<") Then Return image
        Return "<img src='res://" & image & "'>"
    End Function

#End Region

    ''' <summary>
    ''' Active state and delays (in milliseconds) of the info and the action tooltips. Saved in the
    ''' user settings.
    ''' </summary>
    Public Class classSettings
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _infoActive As Boolean = True
        Private _infoAutomaticDelay As Integer = defaultTooltipInfoAutomaticDelay
        Private _infoAutoPopDelay As Integer = defaultTooltipInfoAutoPopDelay
        Private _actionActive As Boolean = True
        Private _actionAutomaticDelay As Integer = defaultTooltipActionAutomaticDelay
        Private _actionAutoPopDelay As Integer = defaultTooltipActionAutoPopDelay

        Public Property infoActive As Boolean
            Get
                Return _infoActive
            End Get
            Set(value As Boolean)
                If value <> _infoActive Then _infoActive = value : notifyPropertyChanged(NameOf(infoActive))
            End Set
        End Property

        Public Property infoAutomaticDelay As Integer
            Get
                Return _infoAutomaticDelay
            End Get
            Set(value As Integer)
                If value <> _infoAutomaticDelay Then _infoAutomaticDelay = value : notifyPropertyChanged(NameOf(infoAutomaticDelay))
            End Set
        End Property

        Public Property infoAutoPopDelay As Integer
            Get
                Return _infoAutoPopDelay
            End Get
            Set(value As Integer)
                If value <> _infoAutoPopDelay Then _infoAutoPopDelay = value : notifyPropertyChanged(NameOf(infoAutoPopDelay))
            End Set
        End Property

        Public Property actionActive As Boolean
            Get
                Return _actionActive
            End Get
            Set(value As Boolean)
                If value <> _actionActive Then _actionActive = value : notifyPropertyChanged(NameOf(actionActive))
            End Set
        End Property

        Public Property actionAutomaticDelay As Integer
            Get
                Return _actionAutomaticDelay
            End Get
            Set(value As Integer)
                If value <> _actionAutomaticDelay Then _actionAutomaticDelay = value : notifyPropertyChanged(NameOf(actionAutomaticDelay))
            End Set
        End Property

        Public Property actionAutoPopDelay As Integer
            Get
                Return _actionAutoPopDelay
            End Get
            Set(value As Integer)
                If value <> _actionAutoPopDelay Then _actionAutoPopDelay = value : notifyPropertyChanged(NameOf(actionAutoPopDelay))
            End Set
        End Property

        Private Sub notifyPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' With useDefaults the default settings, otherwise a copy of the settings in force in
        ''' tooltips, so that changes to it take effect only through update.
        ''' </summary>
        Public Shared Function [get](tooltips As classToolTips, useDefaults As Boolean) As classSettings
            If useDefaults Then Return New classSettings
            Return tooltips.settings.getCopy()
        End Function

        ''' <summary>
        ''' The settings stored in the user settings; missing values take the defaults.
        ''' </summary>
        Friend Shared Function load() As classSettings
            Dim s As New classSettings
            With user.settings
                s._infoActive = .getBoolean("tooltipInfoActive", s._infoActive)
                s._infoAutomaticDelay = .getInteger("tooltipInfoAutomaticDelay", s._infoAutomaticDelay)
                s._infoAutoPopDelay = .getInteger("tooltipInfoAutoPopDelay", s._infoAutoPopDelay)
                s._actionActive = .getBoolean("tooltipActionActive", s._actionActive)
                s._actionAutomaticDelay = .getInteger("tooltipActionAutomaticDelay", s._actionAutomaticDelay)
                s._actionAutoPopDelay = .getInteger("tooltipActionAutoPopDelay", s._actionAutoPopDelay)
            End With
            Return s
        End Function

        ''' <summary>
        ''' Writes the settings into the user settings and saves them.
        ''' </summary>
        Public Shared Sub saveUserSettings(settings As classSettings)
            With user.settings
                .setValue("tooltipInfoActive", settings.infoActive)
                .setValue("tooltipInfoAutomaticDelay", settings.infoAutomaticDelay)
                .setValue("tooltipInfoAutoPopDelay", settings.infoAutoPopDelay)
                .setValue("tooltipActionActive", settings.actionActive)
                .setValue("tooltipActionAutomaticDelay", settings.actionAutomaticDelay)
                .setValue("tooltipActionAutoPopDelay", settings.actionAutoPopDelay)
            End With
            user.save()
        End Sub

        ''' <summary>
        ''' A copy of the values, without the PropertyChanged handlers.
        ''' </summary>
        Public Function getCopy() As classSettings
            Return New classSettings With {
                ._infoActive = _infoActive, ._infoAutomaticDelay = _infoAutomaticDelay, ._infoAutoPopDelay = _infoAutoPopDelay,
                ._actionActive = _actionActive, ._actionAutomaticDelay = _actionAutomaticDelay, ._actionAutoPopDelay = _actionAutoPopDelay}
        End Function

        ''' <summary>
        ''' Applies the info settings to sttInfo and the action settings to sttAction; either may be
        ''' Nothing.
        ''' </summary>
        Public Sub update(sttInfo As C1SuperTooltip, sttAction As C1SuperTooltip)
            If sttInfo IsNot Nothing Then
                sttInfo.Active = infoActive
                sttInfo.AutomaticDelay = infoAutomaticDelay
                sttInfo.AutoPopDelay = infoAutoPopDelay
            End If
            If sttAction IsNot Nothing Then
                sttAction.Active = actionActive
                sttAction.AutomaticDelay = actionAutomaticDelay
                sttAction.AutoPopDelay = actionAutoPopDelay
            End If
        End Sub

        ''' <summary>
        ''' Makes a copy of these settings the settings in force in tooltips and applies it to the main
        ''' tooltips.
        ''' </summary>
        Public Sub update(tooltips As classToolTips)
            tooltips.settings = getCopy()
            tooltips.refresh()
        End Sub

    End Class

End Class
