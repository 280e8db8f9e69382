' Holds tooltip defaults and builds HTML-like markup for rich tooltips. Sizes are kept in twips,
' and each delay has a default paired with an upper limit. The builders return strings. One turns
' a two-dimensional string array into a bordered table, split into a style part and a body. The
' other two compose fixed layouts with an icon header, a rule and detail rows, inserting the
' caller's text as is, so that text may itself carry markup.
Option Strict Off
Option Explicit On
Public Module moduleTooltips
    Public defaultTooltipWidthInTwips As Integer = 4500

    ''' <summary>
    ''' Each delay default has a matching maximum below, and every default lies within its limit.
    ''' </summary>
    Public defaultTooltipInfoAutomaticDelay As Integer = 500
    Public defaultTooltipInfoAutoPopDelay As Integer = 10000
    Public defaultTooltipActionAutomaticDelay As Integer = 500
    Public defaultTooltipActionAutoPopDelay As Integer = 10000


    ''' <summary>
    ''' These are declared without a type, so under Option Strict Off they are Object fields holding
    ''' Integer values.
    ''' </summary>
    Public infoAutomaticDelayMaximum = 5000
    Public infoAutoPopDelayMaximum = 10000
    Public actionAutomaticDelayMaximum = 5000
    Public actionAutoPopDelayMaximum = 10000


    Public defaultTooltipsImageSizeInTwips As New System.Drawing.Size(240, 240)
    ''' <summary>
    ''' Row 0 of s is the header row, and dimension 1 gives the columns. For example, a 3 by 2 array
    ''' yields two header cells followed by two data rows of two cells each. The style output holds
    ''' the CSS for borders and padding, and body holds the table itself.
    ''' </summary>
    Public Sub arrayToToolTipTable(s(,) As String, ByRef style As String, ByRef body As String)
        style = vbCr + vbLf + "table, th, td {border: 1px solid black; border-collapse: collapse;}  " + vbCr + vbLf + "th, td {padding: 2px;}"

        body = vbCr + vbLf + "<table>  " + vbCr + vbLf + "    <tr>"

        For i = 0 To s.GetLength(1) - 1
            body = body + "<th>" + s(0, i) + "</th>"
        Next
        body = body + "</tr>" + vbCr + vbLf

        ' Data rows start at index 1 because row 0 was already written as headers.
        For j = 1 To s.GetLength(0) - 1
            body = body + "<tr>"
            For i = 0 To s.GetLength(1) - 1
                body = body + "<td>" + s(j, i) + "</td>"

            Next
            body = body + "</tr>" + vbCr + vbLf
        Next
        body = body + "</table>"

    End Sub
    Public Function getIndustryCodeToolTip(selectable As Boolean, label As String, documentation As String) As String

        Static tooltipsAdditionalInfo As String = ""
        Dim selectableText As String = ""
        Dim selectableTooltip As String = ""
        Dim imageName As String = ""

        ' Selectable codes get a click icon and a plain note. Group titles get an info icon and a
        ' warning that stresses "not" in bold.
        If selectable Then
            selectableText = "selectable"
            selectableTooltip = "Code selectable."
            imageName = "arrowClick"
        Else
            selectableText = "warning"
            selectableTooltip = "Code <b>not</b> selectable, it's a group title."
            imageName = "info"
        End If
        getIndustryCodeToolTip = vbCr + vbLf + _
            "<table>" + vbCr + vbLf + _
            "    <tr>" + vbCr + vbLf + _
            "        <td>" + vbCr + vbLf + _
            "            <parm><img src='res://" + imageName + "'></parm>" + vbCr + vbLf + _
            "        </td>" + vbCr + vbLf + _
            "        <td>" + vbCr + vbLf + _
            "            <b><parm>" + label + "</parm></b>" + vbCr + vbLf + _
            "        </td>" + vbCr + vbLf + _
            "    </tr>" + vbCr + vbLf + _
            "</table>" + vbCr + vbLf + _
            "<parm><hr noshade size=1 style='margin:2' color=darker></parm>" + vbCr + vbLf + _
            "<div style='margin:1 12'>" + vbCr + vbLf + _
            "    <parm>" + documentation + "</parm>" + vbCr + vbLf + _
            "</div>" + vbCr + vbLf + _
            "<parm><hr noshade size=1 style='margin:2' color=darker></parm>" + vbCr + vbLf + _
            "<table>" + vbCr + vbLf + _
            "    <tr>" + vbCr + vbLf + _
            "        <td><parm><img src='res://" + selectableText + "'></parm></td>" + vbCr + vbLf + _
            "        <td><parm>" + selectableTooltip + "</parm></td>" + vbCr + vbLf + _
            "    </tr>" + vbCr + vbLf + _
            "</table>"

    End Function


    Public Function getStatementInfoToolTip(type As String, title As String, number As String, schemaArchiveName As String, id As String, roleURI As String, Optional iconId As String = "res://arrowClick") As String

        ' The header repeats type and title in bold beside the icon, and the table below lists all
        ' six values in a fixed order.
        Return vbCr + vbLf + _
            "<!DOCTYPE>" + vbCr + vbLf + _
            "<html>  " + vbCr + vbLf + _
            "" + vbCr + vbLf + _
            "    <body>" + vbCr + vbLf + _
            "        <table>" + vbCr + vbLf + _
            "            <tr>" + vbCr + vbLf + _
            "                <td>" + vbCr + vbLf + _
            "                    <parm><img src='" + iconId + "'></parm>" + vbCr + vbLf + _
            "                </td>" + vbCr + vbLf + _
            "                <td><parm><b>" + type + "<br>" + title + "</b></parm></td>" + vbCr + vbLf + _
            "            </tr>" + vbCr + vbLf + _
            "        </table>" + vbCr + vbLf + _
            "        <parm><hr noshade size=1 style='margin:2' color=darker></parm>" + vbCr + vbLf + _
            "        <table>   " + vbCr + vbLf + _
            "            <tr><td><b>Type </b></td><td>" + type + "</td></tr>" + vbCr + vbLf + _
            "            <tr><td><b>Number </b></td><td>" + number + "</td></tr>" + vbCr + vbLf + _
            "            <tr><td><b>Title </b></td><td>" + title + "</td></tr>" + vbCr + vbLf + _
            "            <tr><td><b>File name </b></td><td>" + schemaArchiveName + "</td></tr>" + vbCr + vbLf + _
            "            <tr><td><b>ID </b></td><td>" + id + "</td></tr>" + vbCr + vbLf + _
            "            <tr><td><b>Role URI </b></td><td>" + roleURI + "</td></tr>" + vbCr + vbLf + _
            "        </table>" + vbCr + vbLf + _
            "    </body>" + vbCr + vbLf + _
            "</html>"
    End Function
End Module
