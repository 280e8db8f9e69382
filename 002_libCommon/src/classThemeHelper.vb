' Fills a ribbon menu with the available C1 themes each time it drops down, and marks the current
' application theme with an image. A click on an entry applies that theme and stores its name.
Imports C1.Win.Ribbon

Public Class classThemeHelper
    Private WithEvents _rmTheme As RibbonMenu
    Public WriteOnly Property rmTheme As RibbonMenu
        Set(value As RibbonMenu)
            _rmTheme = value
            AddHandler _rmTheme.DropDown, AddressOf rmTheme_DropDown
        End Set
    End Property
    ''' <summary>
    ''' The old buttons are unhooked and cleared first, so each drop-down lists the current themes
    ''' afresh with one click handler per button.
    ''' </summary>
    Private Sub rmTheme_DropDown(sender As Object, e As EventArgs) Handles _rmTheme.DropDown
        Dim _rb As RibbonButton
        For Each _rb In _rmTheme.Items
            RemoveHandler _rb.Click, AddressOf themeSelected
        Next

        _rmTheme.Items.Clear()
        Dim _themes As String() = C1.Win.C1Themes.C1ThemeController.GetThemes
        Dim _theme As String = C1.Win.C1Themes.C1ThemeController.ApplicationTheme
        Dim _svg As New classVectorGraphics
        For Each _t As String In _themes
            _rb = _rmTheme.Items.Add(_t)
            If _theme = _t Then _rb.SmallImage = _svg.getResourceBitmap(My.Resources.svgSelected, defaultSmallImageSizeInTwips, Nothing)
            AddHandler _rb.Click, AddressOf themeSelected
        Next
    End Sub

    Private Sub themeSelected(sender As Object, e As EventArgs)
        ' The button caption is the theme name as returned by GetThemes. It is kept in the user
        ' settings, which formMain2 reads at the next start.
        C1.Win.C1Themes.C1ThemeController.ApplicationTheme = CType(sender, RibbonButton).Text
        user.settings.setValue("themeName", CType(sender, RibbonButton).Text)
    End Sub
End Class
