Imports System.Globalization
Imports libCommon
Imports libCommon.moduleSysEnums

' The rules of 002_libCommon that the workbook and the settings jobs rest on.
Public Class libCommonTests

    <Fact>
    Public Sub settingsKeepTheirValuesThroughTheSerializedText()
        Dim name As XName = XNamespace.Get("http://example.com/test") + "user"
        Dim settings As New classSettings(name)
        settings.setValue("wsGridLines", 2)
        settings.setValue("wsAlternatingRows", False)
        settings.setValue("themeName", "Office2016White")
        settings.setValue("rate", 1.25D)

        ' classUser keeps only the text (My.Settings.user) and builds the settings from it again
        Dim reloaded As New classSettings(name, settings.settings)
        Assert.Equal(2, reloaded.getInteger("wsGridLines", 3))
        Assert.False(reloaded.getBoolean("wsAlternatingRows", True))
        Assert.Equal("Office2016White", reloaded.getString("themeName", "Office2010Blue"))
        Assert.Equal(1.25D, reloaded.getDecimal("rate"))
        ' an unknown key gives the default, and text that is no XML gives empty settings
        Assert.Equal(3, reloaded.getInteger("missing", 3))
        Assert.Equal("x", New classSettings(name, "not xml").getString("themeName", "x"))
    End Sub

    <Fact>
    Public Sub formatWsValueFollowsTheDecimalsMode()
        Dim us = CultureInfo.GetCultureInfo("en-US")
        Dim saved = decimalsFormatting
        Try
            decimalsFormatting = enumDecimalsFormatting.actual
            Assert.Equal("$1,250", formatWsValue(1250D, enumWsValueType.currency, us, -2))
            Assert.Equal("$1,234.57", formatWsValue(1234.567D, enumWsValueType.currency, us, 2))
            decimalsFormatting = enumDecimalsFormatting.rounded
            Assert.Equal("$1,200", formatWsValue(1250D, enumWsValueType.currency, us, -2))
            decimalsFormatting = enumDecimalsFormatting.shortened
            Assert.Equal("$12", formatWsValue(1250D, enumWsValueType.currency, us, -2))
            ' absoluteValue drops the sign of a negative amount
            Assert.Equal("$1,250", formatWsValue(-1250D, enumWsValueType.currency, us, 0, absoluteValue:=True))
            ' unlimited decimals keep the digits a value has, a sign or symbol after the number included
            Dim de = CultureInfo.GetCultureInfo("de-DE")
            Assert.Equal(String.Format(us, "{0:P1}", 0.125D), formatWsValue(0.125D, enumWsValueType.percent, us, Double.PositiveInfinity))
            Assert.Equal(String.Format(de, "{0:C0}", 5D), formatWsValue(5D, enumWsValueType.currency, de, Double.PositiveInfinity))
        Finally
            decimalsFormatting = saved
        End Try
    End Sub

    ' A header renderer parses every header text through one classParagraphLines.
    <Fact>
    Public Sub headerTextOfLineBreaksAloneHasNoLines()
        Dim paragraphLines As New classParagraphLines
        Using bitmap As New Drawing.Bitmap(1, 1), g = Drawing.Graphics.FromImage(bitmap), font As New Drawing.Font(Drawing.FontFamily.GenericSansSerif, 10)
            paragraphLines.parse(g, font, vbCrLf, 0, 100)
            Assert.Empty(paragraphLines.lines)
            paragraphLines.parse(g, font, "Total contract", 0, 100)
            Assert.Equal(0, paragraphLines.parse(g, font, vbLf, 0, 100).Height)
            Assert.Empty(paragraphLines.lines)
            ' each paragraph's first line takes the indent
            Dim width = paragraphLines.parse(g, font, "Contract", 20, 1000).Width
            Assert.Equal(width, paragraphLines.parse(g, font, "x" & vbCrLf & "Contract", 20, 1000).Width)
        End Using
    End Sub

    <Fact>
    Public Sub superStateParsesNamesAndNumbersAndFallsBackToTheDefault()
        Dim state As superState.enumSuperState
        Assert.True(superState.tryParse(state, " TRUE ", superState.enumSuperState.default))
        Assert.Equal(superState.enumSuperState.true, state)
        Assert.True(superState.tryParse(state, "0", superState.enumSuperState.default))
        Assert.Equal(superState.enumSuperState.false, state)
        Assert.False(superState.tryParse(state, "maybe", superState.enumSuperState.unknown))
        Assert.Equal(superState.enumSuperState.unknown, state)
        ' a missing attribute gives the default
        Assert.Equal(superState.enumSuperState.false, xmlGetAttributeSuperState(Nothing, superState.enumSuperState.false).state)
        ' default takes the value from elsewhere; open states take the open value
        Assert.True(New superState(superState.enumSuperState.default).isTrue(True))
        Assert.False(New superState(superState.enumSuperState.neither).isTrue(True))
    End Sub

End Class
