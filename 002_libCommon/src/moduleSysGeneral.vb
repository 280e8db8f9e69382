' Shared application state and general helpers: global forms, cursors, images, dpi, fonts, theme
' tooltips and an XML resolver, plus functions for strings, sizes, uris, zip archives,
' compression, alignment and bit arrays. globalInitialize hooks the theme-change handler and
' creates the caching resolver. Assigning dpi rebuilds the global cursors and images before
' raising dpiChanged, so those globals stay Nothing until that assignment or a direct refresh
' call. showChild sends modal dialogs through the shared parentForm and raises showingDialogForm
' around each dialog. The zip helpers open archives through tryGetZipArchive, find entries from
' uris through zipFileInfo, and return entry data copied into memory, while the uri helpers build
' absolute or relative uris from a parent.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq
Imports C1.Win.C1InputPanel
Imports System.Runtime.Caching
Imports System.Threading
Imports System.Threading.Tasks

Public Module moduleSysGeneral
    ''' <summary>
    ''' Owner of the modal dialogs shown by showChild; the two-form overload replaces it, so later
    ''' one-argument calls keep using the last form passed there.
    ''' </summary>
    Public parentForm As Form = Nothing
    Public encryptionFileInfo As classEncryptionFileInfo = Nothing
    ''' <summary>
    ''' Backing field of dpi; writing it directly skips the cursor and image refresh and the
    ''' dpiChanged event that the property setter performs.
    ''' </summary>
    Public _dpi As classDpi
    Public user As New classUser
    Public progressReporter As classProgressReporter
    Public globalCancellationTokenSource As New CancellationTokenSource
    ''' <summary>
    ''' Created by globalInitialize and Nothing before that call.
    ''' </summary>
    Public xmlUrlResolver As classXmlUrlResolver
    ''' <summary>
    ''' While this is Nothing, getGlossaryExplanation returns a placeholder text instead of looking
    ''' anything up.
    ''' </summary>
    Public glossary As classGlossary

#Region "Cursors"
    Public cursorHand As System.Windows.Forms.Cursor

    'Hand 
    Public cursorHandAction As System.Windows.Forms.Cursor
    Public cursorHandWarning As System.Windows.Forms.Cursor
    Public cursorHandInfo As System.Windows.Forms.Cursor
    Public cursorHandFont As System.Windows.Forms.Cursor

    'drag 
    Public cursorDragMove As System.Windows.Forms.Cursor
    Public cursorDragNone As System.Windows.Forms.Cursor

    'grab
    Public cursorGrabOpen As System.Windows.Forms.Cursor
    Public cursorGrabClosed As System.Windows.Forms.Cursor
#End Region

#Region "image objects"
    ''' <summary>
    ''' Warning icon drawn in the current theme's tree node text colour; refreshGlobalImages
    ''' rebuilds it on both theme and dpi changes.
    ''' </summary>
    Public iWarningTiny As Image
#End Region

    ''' <summary>
    ''' Must run once at startup: it subscribes to C1 theme changes so images and tooltips follow
    ''' the theme, and it creates the resolver used for XML loading.
    ''' </summary>
    Public Sub globalInitialize()
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged
        xmlUrlResolver = New classXmlUrlResolver
        ' File caching is switched on here. Under none the resolver fetches from the web without
        ' any cache.
        xmlUrlResolver.cacheType = enumCacheType.fileCache
    End Sub

    'reports the company data directory in the common application data path
    Public Function getApplicationCompanyDataDirectory() As String
        ' The folder name comes from the assembly's CompanyName attribute; no trailing separator
        ' is added and the directory is not created here.
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & IO.Path.DirectorySeparatorChar & My.Application.Info.CompanyName
    End Function

    ''' <summary>
    ''' Raised by the dpi setter after cursors and images are rebuilt, with Nothing as sender and
    ''' the new dpi as argument.
    ''' </summary>
    Public Event dpiChanged As EventHandler(Of classDpi)
    ''' <summary>
    ''' Raised by both showChild overloads with the child form as sender: True just before
    ''' ShowDialog and False after it returns.
    ''' </summary>
    Public Event showingDialogForm As EventHandler(Of Boolean)
    Public Event documentDirectoryChanged As EventHandler(Of String)

    ''' <summary>
    ''' Redraws the theme-coloured global images and refreshes the shared tooltips whenever the C1
    ''' application theme changes.
    ''' </summary>
    Public Sub ApplicationThemeChanged(ByVal e As C1.Win.C1Themes.ThemeEventArgs)
        Call refreshGlobalImages()
        Call tooltips.refresh()
    End Sub

#Region "properties"
    Private myFonts As classFonts = New classFonts("")
    Property dpi() As classDpi
        'return screen dpi. Make sure to update when user changes screen resolution
        Set(newVal As classDpi)
            ' Order matters: cursors and images are rebuilt from the new value before dpiChanged
            ' fires, so listeners already see the updated globals.
            _dpi = newVal
            Call refreshGlobalCursors()
            Call refreshGlobalImages()
            RaiseEvent dpiChanged(Nothing, _dpi)
        End Set
        Get
            ' Falls back lazily to 96x96 when no dpi has been set, so callers never get Nothing;
            ' this default does not trigger the refresh or the event.
            If _dpi Is Nothing Then _dpi = New classDpi(96, 96)
            Return _dpi
        End Get
    End Property
    Property fonts() As classFonts
        Set(newVal As classFonts)
            myFonts = newVal
        End Set
        Get
            Return myFonts
        End Get
    End Property

    ''' <summary>
    ''' C1 command holder created when the module is first used.
    ''' </summary>
    Property ch As C1.Win.C1Command.C1CommandHolder = New C1.Win.C1Command.C1CommandHolder

    ''' <summary>
    ''' Declared before tooltips because module fields initialize in declaration order and the
    ''' tooltip object is built from this helper.
    ''' </summary>
    Public themeHelper As New classThemeHelper()
    Public tooltips As New classToolTips(themeHelper)
#End Region


#Region "window message constants"
    ''' <summary>
    ''' Win32 GetWindowLong index for the window style; WS_VSCROLL and WS_HSCROLL are the style bits
    ''' that IsVScrollVisible and IsHScrollVisible test.
    ''' </summary>
    Const GWL_STYLE As Integer = (-16)
    Const WS_VSCROLL As Integer = &H200000
    Const WS_HSCROLL As Integer = &H100000

    ''' <summary>
    ''' ANSI entry point that returns the style as a 32-bit Integer, which is enough for the
    ''' GWL_STYLE bits read here.
    ''' </summary>
    Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
#End Region

#Region "measure text variables"
    ''' <summary>
    ''' Measuring flags: keep the Graphics clip, draw '&amp;' literally rather than as a mnemonic
    ''' prefix, and add no padding around the text.
    ''' </summary>
    Public Const TFlags As TextFormatFlags = TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding
    ''' <summary>
    ''' Zoom factors are bounded to the range 30% to 400%.
    ''' </summary>
    Public WB_MINIMUM_ZOOM As Single = 0.3
    Public WB_MAXIMUM_ZOOM As Single = 4
#End Region


    Public traceON As Boolean = False
#Region "variables"
    Public wbZoomHelper As classWbZoomHelper
    Public nullDate As DateTime = #1/1/0001#
    Public NULL_DATE_STRING As String = "Unknown"

    ''' <summary>
    ''' Twips are 1/1440 inch, so 15 twips is one pixel at 96 dpi and 2880 twips is two inches; the
    ''' sizes below use this unit.
    ''' </summary>
    Public defaultLineWidthInTwips As Integer = 15
    Public defaultPeriodTitleWidthInTwips As Integer = 2880
    Public defaultTreeviewTitleWidthInTwips As Integer = 4320
    Public defaultDropDownTextWidthInWips As Integer = 2160
    Public defaultDropDownButtonWidth As Integer = 345

    Public defaultSplitterWidthInTwips As Integer = 60
    Public defaultItemSpacingInTwips As Integer = 60
    Public defaultPanelChildSpacingInTwips As Size = New Size(60, 30)
    Public defaultItemTinySpacingInTwips As Integer = 15

    Public defaultItemPaddinginTwips As Padding = New Padding(60)
    Public defaultTextPaddinginTwips As Padding = New Padding(30)
    Public defaultInputGroupPaddinginTwips As Padding = New Padding(0, 0, 0, 60)
    Public defaultButtonPaddinginTwips As Padding = New Padding(45)

    ''' <summary>
    ''' Tiny, small and large images are 160, 240 and 480 twips square, which at 96 dpi is about
    ''' 10.7, 16 and 32 pixels.
    ''' </summary>
    Public defaultTinyImageSizeInTwips As Size = New Size(160, 160)
    Public defaultSmallImageSizeInTwips As Size = New Size(240, 240)
    Public defaultSmallWideImageSizeInTwips As Size = New Size(480, 240)
    Public defaultTreeViewImageSizeInTwips As Size = New Size(420, 240)
    Public defaultLargeImageSizeInTwips As Size = New Size(480, 480)
    Public defaultPopupMinimumSizeInTwips As Size = New Size(2160, 2160)
    Public defaultResizeableBorderWidthInTwips As Integer = 75
    Public defaultResizeableCornerWidthInTwips As Integer = 240

    Public printerDpi As Integer = 1200 'printers print in 1200 dpi - to be sure.

    Public globalAlphanumComparator As AlphanumComparator = New AlphanumComparator

    Public Const POSITIVE_INFINITY_DECIMAL_PLACES As Integer = 5

    ''' <summary>
    ''' -2147024809 is 0x80070057, the HResult carried by ArgumentException, which Dictionary.Add
    ''' throws on a duplicate key.
    ''' </summary>
    Public Const ERRORCODE_DUPLICATE_KEY As Integer = -2147024809

    Public rand As Random = New Random()

    Public rtfHtml As classRtfHtml

#End Region

    ''' <summary>
    ''' True when the item range lies inside the target range with both ends inclusive; a reversed
    ''' range on either side gives False. With butNotEqual, identical ranges are rejected: target
    ''' 1..10 with item 1..10 gives False, while item 1..5 gives True because the target end is
    ''' larger.
    ''' </summary>
    Public Function contains(targetFrom As Integer, targetTo As Integer, itemFrom As Integer, itemTo As Integer, Optional butNotEqual As Boolean = False) As Boolean
        If targetFrom <= targetTo AndAlso itemFrom <= itemTo AndAlso itemFrom >= targetFrom AndAlso Not itemTo > targetTo Then
            contains = True
            If butNotEqual Then
                contains = targetFrom < itemFrom OrElse targetTo > itemTo
            End If
        End If
    End Function

#Region "miscellaneous"
    ''' <summary>
    ''' Built once when the module initializes; it holds every culture name such as 'en-US' plus
    ''' every two-letter language code such as 'en', compared without regard to case.
    ''' </summary>
    Private ReadOnly CultureNames As HashSet(Of String) = CreateCultureNames()

    Private Function CreateCultureNames() As HashSet(Of String)
        Dim rawCultures() = CultureInfo.GetCultures(CultureTypes.AllCultures)

        ' Skips the invariant culture, whose name is empty.
        Dim cultures() = rawCultures.Where(Function(x) Not String.IsNullOrEmpty(x.Name)).ToArray()

        Dim rv As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        rv.UnionWith(cultures.Select(Function(x) x.TwoLetterISOLanguageName))
        rv.UnionWith(cultures.Select(Function(x) x.Name))

        Return rv
    End Function

    ''' <summary>
    ''' Example: 'EN-us', 'en' and 'fr' are found, but 'english' is not.
    ''' </summary>
    Friend Function cultureExists(name As String) As Boolean
        Return CultureNames.Contains(name)
    End Function

    ''' <summary>
    ''' Returns -1 for Nothing so callers can tell a missing list from an empty one, which returns
    ''' 0.
    ''' </summary>
    Public Function listCount(Of T)(l As IList(Of T)) As Integer
        If IsNothing(l) Then Return -1
        Return l.Count
    End Function
#End Region

    'returns 0 if denominator = 0. Else numerator/denominator
    Public Function percentSingle(denominator As Decimal, numerator As Decimal) As Single
        percentSingle = 0
        If denominator <> 0 Then
            ' Example: (4, 1) gives 0.25; the Decimal quotient is narrowed to Single.
            percentSingle = CType(numerator / denominator, Single)
        End If
    End Function

    ''' <summary>
    ''' Same rule in Decimal: a zero denominator returns 0 instead of raising DivideByZeroException.
    ''' For example (8, 2) returns 0.25.
    ''' </summary>
    Public Function percentDecimal(denominator As Decimal, numerator As Decimal) As Decimal
        percentDecimal = 0
        If denominator = 0 Then Exit Function
        percentDecimal = numerator / denominator
    End Function

    ''' <summary>
    ''' Shows the form modally over the shared parentForm and keeps it out of the taskbar; the call
    ''' blocks until the dialog closes and then raises the closing notification.
    ''' </summary>
    Public Sub showChild(childForm As System.Windows.Forms.Form)
        childForm.ShowInTaskbar = False

        RaiseEvent showingDialogForm(childForm, True)
        childForm.ShowDialog(parentForm)

        RaiseEvent showingDialogForm(childForm, False)
    End Sub

    ''' <summary>
    ''' Makes newParentForm the shared parentForm for this call and for later ones, and disables it
    ''' while the dialog is open so it takes no input until ShowDialog returns.
    ''' </summary>
    Public Sub showChild(newParentForm As System.Windows.Forms.Form, childForm As System.Windows.Forms.Form)
        parentForm = newParentForm
        parentForm.Enabled = False
        childForm.ShowInTaskbar = False
        RaiseEvent showingDialogForm(childForm, True)

        childForm.ShowDialog(parentForm)

        parentForm.Enabled = True
        RaiseEvent showingDialogForm(childForm, False)
    End Sub

    'this routine refreshes global cursor objects so that icons can resize when dpi changes
    Public Sub refreshGlobalCursors()
        ' Each cursor is rendered from an SVG resource at the large image size; one
        ' classVectorGraphics instance serves all eight renders and is disposed afterwards.
        Using v As New classVectorGraphics
            'custom cursors - hotspot is upper left corner
            cursorHandAction = refreshCursor(v, My.Resources.Resources.svgCursorPointerAction, 135, 15)
            cursorHandWarning = refreshCursor(v, My.Resources.Resources.svgCursorPointerWarning, 135, 15)
            cursorHandInfo = refreshCursor(v, My.Resources.Resources.svgCursorPointerInfo, 135, 15)
            cursorHandFont = refreshCursor(v, My.Resources.Resources.svgCursorPointerFont, 135, 15)

            ' Drag and grab cursors put the hotspot at 240 twips, the middle of the 480-twip
            ' bitmap; the pointer cursors above put it near the top-left corner at 135, 15 twips.
            cursorDragMove = refreshCursor(v, My.Resources.Resources.svgCursorDragMove, 240, 240)
            cursorDragNone = refreshCursor(v, My.Resources.Resources.svgCursorDragNone, 240, 240)

            cursorGrabOpen = refreshCursor(v, My.Resources.Resources.svgCursorGrabOpen, 240, 240)
            cursorGrabClosed = refreshCursor(v, My.Resources.Resources.svgCursorGrabClosed, 240, 240)

        End Using
    End Sub

    Public Sub refreshGlobalImages()
        'repaint all global images
        Dim textColor As Color = getThemeColor("C1TreeView\Palette\Colors\DefaultNodeForeColor", Nothing, Nothing)
        Using v As New classVectorGraphics
            iWarningTiny = v.getResourceImage(My.Resources.Resources.svgWarning, defaultTinyImageSizeInTwips, textColor)
        End Using
    End Sub

    ''' <summary>
    ''' Every cursor bitmap is drawn at the large image size. CreateCursor works on a scaled copy,
    ''' so the source bitmap is disposed here; False means the cursor is not flipped.
    ''' </summary>
    Public Function refreshCursor(v As classVectorGraphics, resource As Byte(), xOffset As Integer, yOffset As Integer) As System.Windows.Forms.Cursor
        Using bm As Bitmap = CType(v.getResourceBitmap(resource, defaultLargeImageSizeInTwips, Nothing), Bitmap)
            Return cursorCreator.CreateCursor(bm, twipsToPixels(xOffset), twipsToPixels(yOffset), False)
        End Using
    End Function


#Region "glossary"
    ''' <summary>
    ''' Terms are lower-cased before lookup, and a fixed placeholder text is returned when no
    ''' glossary is loaded.
    ''' </summary>
    Public Function getGlossaryExplanation(term As String) As String
        term = term.ToLower
        If glossary Is Nothing Then Return "{Glossary file not found}"
        Return glossary.getGlossaryExplanation(term)
    End Function

#End Region

#Region "large numbers"
    Public Function getObjectPropertyNames(obj As Object) As String()
        ' Lists readable public properties in reflection order; getObjectPropertyValues applies
        ' the same CanRead filter, so names and values line up column by column.
        Return obj.GetType.GetProperties.Where(Function(p) p.CanRead).Select(Function(p) p.Name).ToArray
    End Function


    Public Function getObjectPropertyNames(type As Type) As String()
        Return type.GetProperties.Where(Function(p) p.CanRead).Select(Function(p) p.Name).ToArray
    End Function

    Public Function getObjectPropertyValues(obj As Object) As Object()
        ' Reads each readable property through GetValue, so an exception thrown by a getter
        ' surfaces here.
        Return obj.GetType.GetProperties.Where(Function(p) p.CanRead).Select(Function(p) p.GetValue(obj)).ToArray
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function getObjectPropertyTabbedList(objs As IEnumerable(Of Object), Optional type As Type = Nothing) As List(Of String)
        Dim rv As New List(Of String)
        If type IsNot Nothing Then rv.Add(arrayToString(getObjectPropertyNames(type)))
        For Each obj In objs
            rv.Add(arrayToString(getObjectPropertyValues(obj)))
        Next
        Return rv
    End Function
#End Region

#Region "string building"
    ''' <summary>
    ''' Joins the values with the delimiter (tab by default), turns Nothing into an empty field, and
    ''' strips every character in Unicode category C (control, format, private use and so on), so
    ''' embedded tabs or line breaks cannot split a row.
    ''' </summary>
    Public Function arrayToString(a() As Object, Optional delimiter As String = vbTab) As String
        arrayToString = ""
        For Each o In a
            If o Is Nothing Then
                arrayToString = stringAdd(arrayToString, "", delimiter)
            Else
                Dim val As String = System.Text.RegularExpressions.Regex.Replace(o.ToString, "\p{C}+", String.Empty)
                arrayToString = stringAdd(arrayToString, val, delimiter)
            End If
        Next
    End Function

#End Region

#Region "file utilities"
    Public Function fixFileName(fileName As String) As String
        ' Splits on every character that is invalid in a file name and rejoins with '_', so
        ' 'a:b?c.txt' becomes 'a_b_c.txt'; path separators are among them, so a full path is
        ' flattened too.
        Return String.Join("_", fileName.Split(Path.GetInvalidFileNameChars))
    End Function

    ''' <summary>
    ''' Returns Nothing on failure. With stopOnException, each failure brings up a Retry/Cancel
    ''' prompt and the load repeats until it succeeds or Cancel is chosen; without it, the first
    ''' failure ends the attempt silently.
    ''' </summary>
    Public Function loadXDocument(fileName As String, Optional stopOnException As Boolean = False) As XDocument
        'picks up file already opened by the user and retries if defined. Returns new rootstructure
        loadXDocument = Nothing

        Dim keepGoing As Boolean = True
        Do While keepGoing 'Retry in case blocking processes are resolved
            Try
                loadXDocument = XDocument.Load(fileName)
                keepGoing = False
            Catch ex As Exception
                If stopOnException Then
                    Dim userResponse As DialogResult = _messageBox.Show(ex.Message, "File error" & vbCrLf & ex.Message, MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    If userResponse = DialogResult.Cancel Then keepGoing = False
                Else
                    keepGoing = False
                End If
            End Try
        Loop
    End Function


    ''' <summary>
    ''' Reads the named entry as UTF-8 XML from a zip on disk that is opened read-only and closed
    ''' again; xDoc is assigned only when the entry exists, so otherwise it keeps its previous
    ''' value.
    ''' </summary>
    Public Sub loadXDocument(zipFileName As String, archiveFileName As String, ByRef xDoc As XDocument)
        Using archive As ZipArchive = ZipFile.OpenRead(zipFileName)
            Dim zipEntry As ZipArchiveEntry = archive.GetEntry(archiveFileName)
            If zipEntry IsNot Nothing Then
                Using streamReader As StreamReader = New StreamReader(zipEntry.Open, Text.Encoding.UTF8)
                    xDoc = XDocument.Load(streamReader)
                End Using
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Same as the file-name overload, but it works on an archive the caller already holds open and
    ''' does not dispose it.
    ''' </summary>
    Public Sub loadXDocument(archive As ZipArchive, archiveFileName As String, ByRef xDoc As XDocument)
        Dim zipEntry As ZipArchiveEntry = archive.GetEntry(archiveFileName)
        If zipEntry IsNot Nothing Then
            Using streamReader As StreamReader = New StreamReader(zipEntry.Open, Text.Encoding.UTF8)
                xDoc = XDocument.Load(streamReader)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Copies the raw entry bytes (the reader's base stream, not decoded text) into memory and
    ''' rewinds to position 0. It returns Nothing when the entry is missing or any step throws, and
    ''' the caller owns the returned stream.
    ''' </summary>
    Public Function getMemoryStreamFromZipArchive(archive As ZipArchive, archiveFileName As String) As MemoryStream
        getMemoryStreamFromZipArchive = Nothing
        Try
            Dim zipEntry As ZipArchiveEntry = archive.GetEntry(archiveFileName)
            If zipEntry IsNot Nothing Then
                Using streamReader As StreamReader = New StreamReader(zipEntry.Open, Text.Encoding.UTF8)
                    getMemoryStreamFromZipArchive = New MemoryStream
                    streamReader.BaseStream.CopyTo(getMemoryStreamFromZipArchive)
                End Using
                getMemoryStreamFromZipArchive.Position = 0
            End If
        Catch ex As Exception
            getMemoryStreamFromZipArchive = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The lock covers only GetEntry and Open; the caller reads the returned entry stream outside
    ''' it. Any exception becomes a Nothing result.
    ''' </summary>
    Public Function getStreamFromZipArchive(archive As ZipArchive, archiveFileName As String, zipLock As Object) As Stream
        SyncLock zipLock
            getStreamFromZipArchive = Nothing
            Try
                Dim zipEntry As ZipArchiveEntry = archive.GetEntry(archiveFileName)
                If zipEntry IsNot Nothing Then
                    getStreamFromZipArchive = zipEntry.Open
                End If
            Catch ex As Exception
                getStreamFromZipArchive = Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Unlocked variant that returns the live entry stream, which stays usable only while the
    ''' archive is open; it returns Nothing when the entry is missing or opening fails.
    ''' </summary>
    Public Function getStreamFromZipArchive(archive As ZipArchive, archiveFileName As String) As Stream
        getStreamFromZipArchive = Nothing
        Try
            Dim zipEntry As ZipArchiveEntry = archive.GetEntry(archiveFileName)
            If zipEntry IsNot Nothing Then
                getStreamFromZipArchive = zipEntry.Open
            End If
        Catch ex As Exception
            getStreamFromZipArchive = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing if the uri gives no zip info, the archive cannot be opened, or the entry is
    ''' missing. The entry is copied into memory and the archive is closed before returning.
    ''' </summary>
    Public Function getZipArchiveStream(uri As Uri) As Stream
        getZipArchiveStream = Nothing
        Dim archive As ZipArchive = Nothing
        Dim zipEntry As ZipArchiveEntry
        Dim zipInfo As zipFileInfo = Nothing
        ' zipFileInfo.tryGet supplies the archive path and entry name used below; a uri it cannot
        ' handle ends the call with Nothing.
        If zipFileInfo.tryGet(uri, zipInfo) Then
            If tryGetZipArchive(archive, zipInfo.zipFilePath, False) Then
                Using archive
                    zipEntry = archive.GetEntry(zipInfo.entryName)
                    If zipEntry IsNot Nothing Then
                        Dim memoryStream As New MemoryStream
                        Using entryStream As Stream = zipEntry.Open
                            entryStream.CopyTo(memoryStream)
                        End Using
                        memoryStream.Position = 0
                        getZipArchiveStream = memoryStream
                    End If
                End Using
            End If
        End If
    End Function


    ''' <summary>
    ''' Async form of getZipArchiveStream with the same Nothing results; the entry is copied with
    ''' CopyToAsync, and ConfigureAwait(False) lets the rest run without returning to the caller's
    ''' context.
    ''' </summary>
    Public Async Function getZipArchiveStreamAsync(uri As Uri) As Task(Of Stream)
        Dim archive As ZipArchive = Nothing
        Dim zipEntry As ZipArchiveEntry
        Dim zipInfo As zipFileInfo = Nothing
        Dim memoryStream As MemoryStream = Nothing
        If zipFileInfo.tryGet(uri, zipInfo) Then
            If tryGetZipArchive(archive, zipInfo.zipFilePath, False) Then
                Using archive
                    zipEntry = archive.GetEntry(zipInfo.entryName)
                    If zipEntry IsNot Nothing Then
                        memoryStream = New MemoryStream
                        Using entryStream As Stream = zipEntry.Open
                            Await entryStream.CopyToAsync(memoryStream).ConfigureAwait(False)
                        End Using
                        memoryStream.Position = 0
                    End If
                End Using
            End If
        End If
        Return memoryStream
    End Function

    ''' <summary>
    ''' Uses the caller's open archive and leaves it open; only the entry name is taken from the
    ''' uri, so the archive path the uri encodes is not checked against zipArchive.
    ''' </summary>
    Public Async Function getZipArchiveStreamAsync(uri As Uri, zipArchive As ZipArchive) As Task(Of Stream)
        Dim zipEntry As ZipArchiveEntry
        Dim zipInfo As zipFileInfo = Nothing
        Dim memoryStream As MemoryStream = Nothing
        If zipFileInfo.tryGet(uri, zipInfo) Then
            zipEntry = zipArchive.GetEntry(zipInfo.entryName)
            If zipEntry IsNot Nothing Then
                memoryStream = New MemoryStream
                Using entryStream As Stream = zipEntry.Open
                    Await entryStream.CopyToAsync(memoryStream).ConfigureAwait(False)
                End Using
                memoryStream.Position = 0
            End If
        End If
        Return memoryStream
    End Function

    Public Function tryGetZipArchiveStream(ByRef stream As Stream, uri As Uri) As Boolean
        stream = getZipArchiveStream(uri)
        Return stream IsNot Nothing
    End Function

    ''' <summary>
    ''' Like getZipArchiveStream, but it also reports the entry's uncompressed size from
    ''' ZipArchiveEntry.Length; length stays 0 when no entry is read.
    ''' </summary>
    Public Function tryGetZipArchiveStream(ByRef stream As Stream, ByRef length As Long, uri As Uri) As Boolean
        Dim archive As ZipArchive = Nothing
        Dim zipEntry As ZipArchiveEntry
        Dim zipInfo As zipFileInfo = Nothing

        length = 0
        If zipFileInfo.tryGet(uri, zipInfo) Then
            If tryGetZipArchive(archive, zipInfo.zipFilePath, False) Then
                Using archive
                    zipEntry = archive.GetEntry(zipInfo.entryName)
                    If zipEntry IsNot Nothing Then
                        length = zipEntry.Length
                        stream = New MemoryStream
                        Using entryStream As Stream = zipEntry.Open
                            entryStream.CopyTo(stream)
                        End Using
                        stream.Position = 0
                    End If
                End Using
            End If
        End If
        Return stream IsNot Nothing
    End Function

    ''' <summary>
    ''' Opens the zip read-only with the same retry-on-prompt rule as loadXDocument. On success the
    ''' caller owns the archive and must dispose it, as the getZipArchive helpers do with Using.
    ''' </summary>
    Public Function tryGetZipArchive(ByRef zipArchive As ZipArchive, zipFileName As String, Optional stopOnException As Boolean = False) As Boolean
        'retries if defined. Returns true when the archive has been opened
        Dim keepGoing As Boolean = True
        Do While keepGoing 'Retry in case blocking processes are resolved
            Try
                zipArchive = ZipFile.OpenRead(zipFileName)
                keepGoing = False
            Catch ex As Exception
                If stopOnException Then
                    Dim userResponse As DialogResult = _messageBox.Show(ex.Message, "Zip Archive error" & vbCrLf & ex.Message, MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    If userResponse = DialogResult.Cancel Then keepGoing = False
                Else
                    keepGoing = False
                End If
            End Try
        Loop

        Return zipArchive IsNot Nothing
    End Function


#End Region

    'gets the address of an object in memory without creating an extra copy.
    'should also work for C# variables
    Public Function StrPtr(ByVal obj As Object) As Long
        'Get the handle of the string in order to find its location in memory
        Dim gch As GCHandle = GCHandle.Alloc(obj, GCHandleType.Pinned)
        'Retrieve the pointer
        Dim p_obj As Long = gch.AddrOfPinnedObject().ToInt64()
        'Release the handle
        gch.Free()
        'Return the pointer
        Return p_obj
    End Function

    Public Function hasNegativeParenthesis(format As String) As Boolean
        ' Formats -1 with the given format and looks for ')': '#,##0;(#,##0)' gives '(1)' and
        ' True, while '0' gives '-1' and False.
        Dim formatted As String = (-1).ToString(format)
        Return formatted.IndexOf(")") > -1
    End Function

    ''' <summary>
    ''' The TypeCode range SByte through Decimal covers the eleven built-in numeric types. Nullable
    ''' types report TypeCode.Object and give False, while an enum reports its underlying type code
    ''' and so counts as numeric here, unlike in objectIsNumeric.
    ''' </summary>
    Public Function IsNumericTypeDepricated(type As Type) As Boolean
        'a numeric type can be comprared to another numeric type
        'https://stackoverflow.com/questions/2966407/how-to-determine-if-a-type-is-a-numeric-type

        Select Case System.Type.GetTypeCode(type)
            Case TypeCode.SByte To TypeCode.Decimal
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function getNumbers(input As String) As String
        ' Keeps only characters that Char.IsDigit accepts, so 'a1-2b3' becomes '123'; signs and
        ' decimal points are dropped too.
        Return New String(input.Where(Function(c) Char.IsDigit(c)).ToArray())
    End Function


#Region "quick lookup of numeric types"
    Public Function isNumericType(type As Type) As Boolean
        'Verifies that variable is a numeric type. Fast, no boxing required

        Static types As New HashSet(Of Type)() From {
            GetType(Integer),
            GetType(Double),
            GetType(Decimal),
            GetType(Long),
            GetType(Short),
            GetType(SByte),
            GetType(Byte),
            GetType(ULong),
            GetType(UShort),
            GetType(UInteger),
            GetType(Single)
        }

        ' Matching is exact: Nullable(Of Integer), enums and Boolean are not in the set and give
        ' False.
        If type Is Nothing Then Return False
        Return types.Contains(type)
    End Function
#End Region

#Region "number format conversions"
    ''' <summary>
    ''' Maps a power of ten to its English place name, so 3 gives 'thousands' and -2 gives
    ''' 'hundredths'; 0 gives 'none' and anything outside -5..11 gives 'unknown'.
    ''' </summary>
    Public Function power(exponent As Integer) As String
        Select Case exponent
            Case -5
                Return "hundred thousandths"
            Case -4
                Return "ten thousandths"
            Case -3
                Return "thousandths"
            Case -2
                Return "hundredths"
            Case -1
                Return "tenths"
            Case 0
                Return "none"
            Case 1
                Return "tens"
            Case 2
                Return "hundreds"
            Case 3
                Return "thousands"
            Case 4
                Return "ten thousands"
            Case 5
                Return "hundred thousands"
            Case 6
                Return "millions"
            Case 7
                Return "ten millions"
            Case 8
                Return "hundred millions"
            Case 9
                Return "billions"
            Case 10
                Return "ten billions"
            Case 11
                Return "hundred billions"
        End Select
        Return "unknown"
    End Function
#End Region

    Public Function ordinal(intNumber As Integer) As String
        'This function takes an integer number as input its return value string 
        'appends numeric suffixes th, st, nd or rd to the input number.  
        Dim strNumber As String = intNumber.ToString
        Dim intDigit As Integer

        ' Numbers of three or more characters that end in 11, 12 or 13 take 'th', so 112 becomes
        ' '112th' before the last-digit rule could give 'nd'.
        If CStr(intNumber).Length > 2 Then
            intDigit = CInt(CStr(intNumber).Substring(CStr(intNumber).Length - 2, 2))
            If (intDigit >= 11) And (intDigit <= 13) Then
                Return strNumber + "th"
            End If
        End If

        ' From 21 up, only the last digit counts: 22 gives '22nd', 101 gives '101st' and 30 gives
        ' '30th'.
        If intNumber >= 21 Then
            intDigit = CInt(intNumber.ToString.Substring(intNumber.ToString.Length - 1, 1))
            Select Case intDigit
                Case 1
                    Return strNumber + "st"
                Case 2
                    Return strNumber + "nd"
                Case 3
                    Return strNumber + "rd"
                Case 0, 4 To 9
                    Return strNumber + "th"
            End Select
            Return strNumber
        End If

        ' 1 to 20 are handled directly so that 11, 12 and 13 get 'th'; 0 falls through and comes
        ' back without a suffix.
        Select Case intNumber
            Case 1
                Return strNumber + "st"
            Case 2
                Return strNumber + "nd"
            Case 3
                Return strNumber + "rd"
            Case 4 To 20
                Return strNumber + "th"
        End Select
        Return strNumber  'no number issues
    End Function


#Region "error tooltip"
    Public Function BuildErrorTip(c As InputComponent, err As String) As String
        'used only in classInputPanel
        Return String.Format("{0}<table style='background-color:#FFDDDD'><tr style='vertical-align:top;'><td><img src='res://errorinfo'/><td>{1}</table>", c.ToolTipText, err)
    End Function
#End Region


    ''' <summary>
    ''' Reads the window's style bits and tests WS_VSCROLL; a set bit means the vertical bar is
    ''' shown.
    ''' </summary>
    Function IsVScrollVisible(ByVal Hwnd As Long) As Boolean
        'determine if scrollbar is visible
        IsVScrollVisible = (GetWindowLong(Hwnd, GWL_STYLE) And WS_VSCROLL) <> 0
    End Function
    Function IsHScrollVisible(ByVal Hwnd As Long) As Boolean
        'determine if scrollbar is visible
        IsHScrollVisible = (GetWindowLong(Hwnd, GWL_STYLE) And WS_HSCROLL) <> 0
    End Function




#Region "measure text helper functions"
    ''' <summary>
    ''' Returns the same Font object when the factor is 1, so the caller must not dispose the result
    ''' in that case. Otherwise it returns a new font in points that the caller owns, e.g. 10 pt at
    ''' 1.5 gives 15 pt.
    ''' </summary>
    Public Function getZoomFont(font As Font, zoomFactor As Single) As Font
        If zoomFactor = 1 Then Return font
        Return New Font(font.FontFamily, font.SizeInPoints * zoomFactor, font.Style)
    End Function

    ''' <summary>
    ''' Width of the widest space-separated word, i.e. the narrowest width at which no word has to
    ''' break; MeasureString's Single result is converted to Integer.
    ''' </summary>
    Public Function getMaxWordWidth(g As System.Drawing.Graphics, f As Font, s As String) As Integer
        getMaxWordWidth = 0
        Dim words As String() = s.Split(" ")
        For Each word In words
            getMaxWordWidth = Math.Max(getMaxWordWidth, g.MeasureString(word, f).Width)
        Next
    End Function

#End Region

#Region "text compression"
    ''' <summary>
    ''' Base64 of compressStringToByteArray, so the result can be stored as text; decompressString
    ''' reverses it.
    ''' </summary>
    Public Function compressString(text As String) As String
        Return Convert.ToBase64String(compressStringToByteArray(text))
    End Function

    ''' <summary>
    ''' Output layout: four bytes holding the UTF-8 byte count in the machine's byte order, followed
    ''' by the GZip data, so for 'abc' the prefix is 03 00 00 00 on little-endian hardware.
    ''' leaveOpen True keeps msIn readable after the GZip stream is disposed, and that disposal is
    ''' what flushes the last compressed block.
    ''' </summary>
    Public Function compressStringToByteArray(text As String) As Byte()
        Dim textBytes As Byte() = Encoding.UTF8.GetBytes(text)
        Dim msIn As MemoryStream = New MemoryStream

        Using gzStream As GZipStream = New GZipStream(msIn, CompressionMode.Compress, True)
            gzStream.Write(textBytes, 0, textBytes.Length)
        End Using

        msIn.Position = 0
        Dim msOut As MemoryStream = New MemoryStream
        Dim compressed(CInt(msIn.Length - 1)) As Byte
        msIn.Read(compressed, 0, compressed.Length)

        Dim gzBuffer(compressed.Length + 4 - 1) As Byte
        Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
        Buffer.BlockCopy(BitConverter.GetBytes(textBytes.Length), 0, gzBuffer, 0, 4)
        Return gzBuffer
    End Function

    ''' <summary>
    ''' Expects text from compressString: Base64 wrapped around the length-prefixed GZip layout.
    ''' </summary>
    Public Function decompressString(compressedText As String) As String
        Dim gzBuffer As Byte() = Convert.FromBase64String(compressedText)
        Return Encoding.UTF8.GetString(decompressByteArray(gzBuffer))
    End Function

    Public Function decompressByteArrayToString(gzBuffer As Byte()) As String
        Return Encoding.UTF8.GetString(decompressByteArray(gzBuffer))
    End Function

    ''' <summary>
    ''' Returns the decompressed element of a gzipped byte array
    ''' </summary>
    ''' <param name="gzBuffer">byte array to be decompressed</param>
    ''' <returns>Uncompressed byte array</returns>
    Public Function decompressByteArray(gzBuffer As Byte()) As Byte()
        ' Reads the 4-byte length prefix to size the output, copies the GZip part after it into a
        ' memory stream, and reads until the buffer is full. If the data ends early, the loop
        ' stops and the remaining bytes stay zero.
        Using msDecompressed As MemoryStream = New MemoryStream
            Dim msgLength As Integer = BitConverter.ToInt32(gzBuffer, 0)
            msDecompressed.Write(gzBuffer, 4, gzBuffer.Length - 4)

            Dim decompressed(msgLength - 1) As Byte

            msDecompressed.Position = 0
            Using gzStream As GZipStream = New GZipStream(msDecompressed, CompressionMode.Decompress)
                Dim totalRead As Integer = 0
                Do While totalRead < decompressed.Length
                    Dim bytesRead As Integer = gzStream.Read(decompressed, totalRead, decompressed.Length - totalRead)
                    If bytesRead = 0 Then Exit Do
                    totalRead += bytesRead
                Loop
            End Using

            Return decompressed
        End Using
    End Function
#End Region

#Region "string manipulation"
    ''' <summary>
    ''' Returns the string between the sStart and sEnd parts of the sTarget string
    ''' </summary>
    Public Function getStringBoundedBy(sTarget As String, sStart As String, sEnd As String) As String
        '------------------------------------------------------------------------
        'http:'www.codeproject.com/KB/aspnet/ParseHTMLFiles.aspx
        '   'Step 1. Start sTarget at the index of the start of the tag
        '   'Step 2. Find the first character after the tag that is related to the sTarget
        '   'Step 3. Now find the closing tag
        '   'Step 4. Now return whatever is bounded by these two tags

        getStringBoundedBy = ""
        ' Uses the first sStart and the first sEnd after it, so ('<b>x</b><b>y</b>', '<b>',
        ' '</b>') gives 'x'; it returns '' when either marker is missing, and the search is
        ' culture-sensitive String.IndexOf.
        Dim iStartPosition As Integer = sTarget.IndexOf(sStart)
        If iStartPosition > -1 Then
            iStartPosition += Len(sStart)
            Dim iEndPosition As Integer = sTarget.IndexOf(sEnd, iStartPosition)
            If iEndPosition > -1 Then
                getStringBoundedBy = sTarget.Substring(iStartPosition, iEndPosition - iStartPosition)
            End If
        End If

    End Function

    Public Function ShortenStringWithEllipsis2(targetString As String, targetLength As Integer) As String
        'this function is slow. Do not use it until all other functions have been exhausted.
        If targetString.Length() <= targetLength Then Return targetString

        ' Puts a ChrW(1) marker at the middle and trims one character from each side of it per
        ' pass until the length fits; the marker then becomes one '…', so the final length counts
        ' it as a single character. With '|' as the marker, 'abcdefghij' with 6 goes
        ' 'abcde|fghij', 'abcd|ghij', 'abc|hij', 'ab|ij', then 'ab…ij'.
        ShortenStringWithEllipsis2 = targetString.Substring(0, targetString.Length() / 2) & ChrW(1) & targetString.Substring(targetString.Length() / 2)
        Dim s As String()
        While ShortenStringWithEllipsis2.Length() > targetLength
            s = Split(ShortenStringWithEllipsis2, ChrW(1))
            s(0) = s(0).Substring(0, s(0).Length() - 1)
            s(1) = s(1).Substring(1)
            ShortenStringWithEllipsis2 = s(0) & ChrW(1) & s(1)
        End While
        If ShortenStringWithEllipsis2.Contains(ChrW(1)) Then ShortenStringWithEllipsis2 = ShortenStringWithEllipsis2.Replace(ChrW(1), "…")
    End Function
    ''' <summary>
    ''' Word-based shortening: keeps the first two words and the last word, adds middle words while
    ''' they fit, and joins with '...'. For example, 'the quick brown fox jumps' with 20 tries 'the
    ''' quick brown...jumps' (23, too long) and returns 'the quick...jumps'. Two or fewer words, or
    ''' a first-two-plus-last form that is not shorter than the target, fall back to the
    ''' middle-ellipsis version.
    ''' </summary>
    Public Function ShortenStringWithEllipsis(targetString As String, targetLength As Integer) As String
        'this function is faster than the other 
        Dim shortenedString As String = Nothing
        If targetString.Length() <= targetLength Then
            shortenedString = targetString
        Else
            Dim words As String() = targetString.Split(" ")
            If words.Count > 2 Then
                Dim firstTwoWords As String = words(0) + " " + words(1)
                Dim lastword As String = words(words.Count - 1)

                If (firstTwoWords + "..." + lastword).Length < targetLength Then
                    'we have room to add more
                    Dim x = 1
                    Dim maxCheck = words.Count() - 1
                    While True
                        x = x + 1
                        If (firstTwoWords + " " + words(x) + "..." + lastword).Length > targetLength Then
                            'cant add any more
                            shortenedString = firstTwoWords + "..." + lastword
                            Exit While
                        Else
                            firstTwoWords += " " + words(x)
                        End If
                    End While
                End If

            End If
        End If
        If shortenedString Is Nothing Then
            Return ShortenStringWithEllipsis2(targetString, targetLength)
        Else
            Return shortenedString
        End If
    End Function
    Public Function ShortenStringWithEllipsis2(targetString As String, targetWidth As Integer, targetFont As Font) As String
        'this function is slow. Do not use it until all other functions have been exhausted.
        If TextRenderer.MeasureText(targetString, targetFont).Width <= targetWidth OrElse targetString.Length <= 10 Then Return targetString

        ShortenStringWithEllipsis2 = targetString.Substring(0, targetString.Length() / 2) & ChrW(1) & targetString.Substring(targetString.Length() / 2)
        Dim s As String()
        While TextRenderer.MeasureText(ShortenStringWithEllipsis2, targetFont).Width > targetWidth
            s = Split(ShortenStringWithEllipsis2, ChrW(1))
            s(0) = s(0).Substring(0, s(0).Length() - 1)
            s(1) = s(1).Substring(1)
            ShortenStringWithEllipsis2 = s(0) & ChrW(1) & s(1)
        End While
        If ShortenStringWithEllipsis2.Contains(ChrW(1)) Then ShortenStringWithEllipsis2 = ShortenStringWithEllipsis2.Replace(ChrW(1), "…")
    End Function
    Public Function ShortenStringWithEllipsis(targetString As String, targetWidth As Integer, targetFont As Font) As String
        'this function is fast when an ellipsis is used, but if no ellipsis is used (meaning that the target string is only slightly wider than the target width),
        'then this function calls the slow shortenstringwithellipsis2 function.

        Dim shortenedString As String = Nothing

        Dim words As String() = targetString.Split(" ")
        If words.Count > 2 Then
            Dim firstTwoWords As String = words(0) + " " + words(1)
            Dim lastword As String = words(words.Count - 1)
            Dim s1 As String = firstTwoWords + " " + lastword

            ' Middle words are tried only if the first two words plus the last one are narrower
            ' than targetWidth; when the next word would overflow, '...' joins the kept words to
            ' the last word.
            If TextRenderer.MeasureText(s1, targetFont).Width < targetWidth Then
                'we have room to add more
                Dim x = 1
                Dim maxCheck = words.Count() - 1
                While True
                    If x = maxCheck - 1 Then
                        'we have room to add them all
                        shortenedString = firstTwoWords + " " + lastword
                        Exit While
                    End If
                    x = x + 1
                    s1 = firstTwoWords + words(x) + " " + lastword
                    If TextRenderer.MeasureText(s1, targetFont).Width > targetWidth Then
                        'cant add any more
                        shortenedString = firstTwoWords + "..." + lastword
                        Exit While
                    Else
                        firstTwoWords += " " + words(x)
                    End If
                End While

            End If

        End If
        If shortenedString Is Nothing Then
            Return ShortenStringWithEllipsis2(targetString, targetWidth, targetFont)
        Else
            Return shortenedString
        End If
    End Function


    ''' <summary>
    ''' ByRef form of stringAdd: the separator is inserted only when baseString already has text, so
    ''' '' plus 'a' gives 'a' and 'a' plus 'b' with ',' gives 'a,b'; an empty newString still adds
    ''' the separator.
    ''' </summary>
    Public Sub addString(ByRef baseString As String, newString As String, Optional seperator As String = "")
        'add newstring to the end of the base string
        If String.IsNullOrEmpty(baseString) Then
            baseString = newString
        Else
            baseString += seperator + newString
        End If
    End Sub

    ''' <summary>
    ''' Function form of addString, usable as an extension and chainable; arrayToString and
    ''' uLongsToHex build their lists with it.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function stringAdd(baseString As String, newString As String, Optional seperator As String = "") As String
        If String.IsNullOrEmpty(baseString) Then
            stringAdd = newString
        Else
            stringAdd = baseString + seperator + newString
        End If
    End Function

    ''' <summary>
    ''' Upper-cases only the first character with the current culture and leaves the rest, so 'hello
    ''' World' becomes 'Hello World'; Nothing and '' come back as given.
    ''' </summary>
    Public Function uppercaseFirstLetter(val As String) As String
        If String.IsNullOrEmpty(val) Then
            uppercaseFirstLetter = val
        Else
            Dim array As Char() = val.ToCharArray()
            array(0) = Char.ToUpper(array(0))
            uppercaseFirstLetter = New [String](array)
        End If
    End Function

    ''' <summary>
    ''' Removes every '[...]' span including the brackets and then trims, so 'a [x] b [y]' becomes
    ''' 'a  b', and a '[' with no ']' after it stays. Spans do not nest: 'a [b [c] d] e' is cut from
    ''' the first '[' to the first ']', which leaves 'a  d] e'.
    ''' </summary>
    Public Function removeTextBetweenBrackets(s As String) As String
        Dim startIndex As Integer = s.IndexOf("[")
        While startIndex <> -1
            If s.IndexOf("]", startIndex) <> -1 Then
                s = String.Format("{0}{1}", s.Substring(0, startIndex), s.Substring(s.IndexOf("]", startIndex) + 1))
                ' Steps back one so the next search starts at the removal point, where the text
                ' after the span now sits.
                startIndex -= 1
            End If
            startIndex = s.IndexOf("[", If(startIndex + 1 > s.Length, 0, startIndex + 1))
        End While
        Return s.Trim()
    End Function

    ' Returns -1 If CharToFind did Not occur (n) times
    Public Function getNthIndex(searchString As String, charToFind As Char, n As Integer) As Integer
        Dim c = searchString.Select(Function(c1, i) New With {.Character = c1, .Index = i}).Where(Function(x) x.Character = charToFind).ElementAtOrDefault(n - 1)
        If c Is Nothing Then Return -1
        Return c.Index
    End Function
#End Region


#Region "size helper functions"

    Public Function sizeUnion(size1 As Size, size2 As Size) As Size
        'creates a patch work of size 1 and size 2 that is as large as the large of the two widths and the two heights
        Return New Size(Math.Max(size1.Width, size2.Width), Math.Max(size1.Height, size2.Height))
    End Function

    ''' <summary>
    ''' Example: (10, 20) and (30, 5) give (40, 20).
    ''' </summary>
    Public Function sizeCombine(size1 As Size, size2 As Size) As Size
        'creates a patch work of size 1 and size 2 that is as wide as both widths combined
        Return New Size(size1.Width + size2.Width, Math.Max(size1.Height, size2.Height))
    End Function

    ''' <summary>
    ''' Adds Padding.Horizontal (left plus right) to the width and Padding.Vertical (top plus
    ''' bottom) to the height.
    ''' </summary>
    Public Function padSizeF(size As SizeF, padding As System.Windows.Forms.Padding) As SizeF
        Return New SizeF(size.Width + padding.Horizontal, size.Height + padding.Vertical)
    End Function


    Public Function padSize(size As Size, padding As System.Windows.Forms.Padding) As Size
        Return New Size(size.Width + padding.Horizontal, size.Height + padding.Vertical)
    End Function

    ''' <summary>
    ''' Rounds the SizeF up first, so (10.2, 5.0) becomes (11, 5) before padding and fractional text
    ''' sizes are never cut.
    ''' </summary>
    Public Function padSize(sizeF As SizeF, padding As System.Windows.Forms.Padding) As Size
        Dim size As Size = Size.Ceiling(sizeF)
        Return New Size(size.Width + padding.Horizontal, size.Height + padding.Vertical)
    End Function


    ''' <summary>
    ''' Gives the same result as sizeUnion.
    ''' </summary>
    Public Function sizeMax(size0 As Size, size1 As Size) As Size
        Return New Size(Math.Max(size0.Width, size1.Width), Math.Max(size0.Height, size1.Height))
    End Function

    Public Function sizeMax(size0 As SizeF, size1 As SizeF) As SizeF
        Return New SizeF(Math.Max(size0.Width, size1.Width), Math.Max(size0.Height, size1.Height))
    End Function
    Public Function sizeMin(size0 As Size, size1 As Size) As Size
        Return New Size(Math.Min(size0.Width, size1.Width), Math.Min(size0.Height, size1.Height))
    End Function

    Public Function sizeMin(size0 As SizeF, size1 As SizeF) As SizeF
        Return New SizeF(Math.Min(size0.Width, size1.Width), Math.Min(size0.Height, size1.Height))
    End Function

#End Region


#Region "object equality and hashcodes"
    ''' <summary>
    ''' Unwraps Nullable first, so Nullable(Of Decimal) counts as numeric; enums are excluded
    ''' explicitly because their TypeCode is that of the underlying integer.
    ''' </summary>
    Public Function objectIsNumeric(typeToCheck As Type) As Boolean
        If typeToCheck Is Nothing Then Return False
        If typeToCheck.IsEnum Then Return False
        If Nullable.GetUnderlyingType(typeToCheck) IsNot Nothing Then Return objectIsNumeric(Nullable.GetUnderlyingType(typeToCheck))

        Select Case Type.GetTypeCode(typeToCheck)
            Case TypeCode.SByte To TypeCode.Decimal
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Reference equality or two Nothings short-circuit to True; otherwise object1's Equals
    ''' decides, so for types whose Equals is not symmetric the answer can depend on argument order.
    ''' </summary>
    Public Function objectsEqual(object1 As Object, object2 As Object) As Boolean
        If object1 Is object2 Then Return True
        If object1 Is Nothing Then Return object2 Is Nothing
        Return object1.Equals(object2)
    End Function

    ''' <summary>
    ''' Negation of objectsEqual, with an explicit check that object2 is Nothing before Equals is
    ''' called.
    ''' </summary>
    Public Function objectsDifferent(object1 As Object, object2 As Object) As Boolean
        If object1 Is object2 Then Return False
        If object1 Is Nothing Then Return Not object2 Is Nothing
        If object2 Is Nothing Then Return True
        Return Not object1.Equals(object2)
    End Function

    ''' <summary>
    ''' Compares only whether each argument is Nothing, not the values: (Nothing, Nothing) and (1,
    ''' 2) both give True, while (Nothing, 1) gives False.
    ''' </summary>
    Public Function objectsNothingnessTheSame(object1 As Object, object2 As Object) As Boolean
        If object1 Is Nothing AndAlso object2 Is Nothing Then Return True
        If Not object1 Is Nothing AndAlso Not object2 Is Nothing Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Nothing hashes to 0, so hashes of optional values can be combined without a null check.
    ''' </summary>
    Public Function objectHashCode(obj As Object) As Integer
        If IsNothing(obj) Then Return 0
        Return obj.GetHashCode
    End Function

#End Region

#Region "geometry"
    Public Enum enumNegativeSignLocation
        none
        left
        right
        both
    End Enum

    Public Function degreesToRadians(degrees As Double) As Double
        ' 180 degrees gives Math.PI.
        Return degrees * Math.PI / 180.0
    End Function

    Public Function alignmentUpdate(alignment, newAlignment) As moduleSysEnums.enumAlignment
        'merges the requested change with the current alignment where not impacted upon, e.g. merge hAlign and vAlign together given just one or the other
        Dim rv = alignment
        ' Any HAlign bit in newAlignment replaces only the horizontal part. For example, current
        ' HAlignRight Or VAlignBottom (&H82) with new HAlignCenter (&H1): &H82 And Not &H3F is
        ' &H80, Or &H1 gives &H81, centre-bottom. Both parameters are untyped, so these operations
        ' run late-bound.
        If newAlignment And enumAlignment.HAlign Then
            rv = (rv And Not enumAlignment.HAlign) Or (newAlignment And enumAlignment.HAlign)
        End If
        If newAlignment And enumAlignment.VAlign Then
            rv = (rv And Not enumAlignment.VAlign) Or (newAlignment And enumAlignment.VAlign)
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Starts from NoPrefix and NoPadding and adds one horizontal and one vertical TextRenderer
    ''' flag, so HAlignCenter Or VAlignMiddle also gets HorizontalCenter and VerticalCenter. Left
    ''' and Top are zero in TextFormatFlags, so those cases add nothing.
    ''' </summary>
    Public Function getTextFormatFlagsFromAlignment(alignment As enumAlignment) As TextFormatFlags
        getTextFormatFlagsFromAlignment = TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding
        Select Case alignment And enumAlignment.HAlign
            Case enumAlignment.HAlignLeft
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.Left
            Case enumAlignment.HAlignCenter
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.HorizontalCenter
            Case enumAlignment.HAlignRight
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.Right
        End Select
        Select Case alignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.Top
            Case enumAlignment.VAlignMiddle
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.VerticalCenter
            Case enumAlignment.VAlignBottom
                getTextFormatFlagsFromAlignment = getTextFormatFlagsFromAlignment Or TextFormatFlags.Bottom
        End Select
    End Function

    ''' <summary>
    ''' Left maps to Near, right to Far, and every other value to Center.
    ''' </summary>
    Public Function stringAlignmentfromHorizontalAlignment(horizontalAlignment As enumHorizontalAlignment) As StringAlignment
        Select Case horizontalAlignment
            Case enumHorizontalAlignment.left
                Return StringAlignment.Near
            Case enumHorizontalAlignment.right
                Return StringAlignment.Far
            Case Else
                Return StringAlignment.Center
        End Select
    End Function
    Public Function stringAlignmentfromVerticalAlignment(verticalAlignment As enumVerticalAlignment) As StringAlignment
        Select Case verticalAlignment
            Case enumVerticalAlignment.top
                Return StringAlignment.Near
            Case enumVerticalAlignment.bottom
                Return StringAlignment.Far
            Case Else
                Return StringAlignment.Center
        End Select
    End Function


    ''' <summary>
    ''' Masks out the horizontal bits before matching; horizontal values other than left and right
    ''' become Center.
    ''' </summary>
    Public Function getHStringAlignment(alignment As enumAlignment) As StringAlignment
        Select Case alignment And enumAlignment.HAlign
            Case enumAlignment.HAlignLeft
                Return StringAlignment.Near
            Case enumAlignment.HAlignRight
                Return StringAlignment.Far
            Case Else
                Return StringAlignment.Center
        End Select
    End Function

    Public Function getVStringAlignment(alignment As enumAlignment) As StringAlignment
        Select Case alignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                Return StringAlignment.Near
            Case enumAlignment.VAlignBottom
                Return StringAlignment.Far
            Case Else
                Return StringAlignment.Center
        End Select
    End Function

    ''' <summary>
    ''' True only when every bit of flags is set in target: (6, 2) is True and (6, 3) is False, and
    ''' flags 0 is always True.
    ''' </summary>
    Public Function boolHas(target As Integer, flags As Integer) As Boolean
        Return (target And flags) = flags
    End Function


#Region "uniqueIdentifierBody"
    ''' <summary>
    ''' index gives the index as decimal text and uid a fresh GUID on every call; any other method
    ''' gives Nothing.
    ''' </summary>
    Public Function getUniqueIdentifierBody(uniqueIdentifierMethod As enumUniqueIdentifierMethod, index As Integer) As String
        Select Case uniqueIdentifierMethod
            Case enumUniqueIdentifierMethod.index
                Return index.ToString
            Case enumUniqueIdentifierMethod.uid
                Return Guid.NewGuid.ToString
        End Select
        Return Nothing
    End Function

#End Region
#End Region

#Region "uri"
    ''' <summary>
    ''' In absolute mode, a well-formed absolute url is used as it stands; anything else is resolved
    ''' against parentUri, which for file uris is first rebuilt from its AbsoluteUri. Relative mode
    ''' returns a uri relative to parentUri and needs an absolute parentUri unless url is itself
    ''' absolute. Failures throw uriCreationException, or return Nothing when throwException is
    ''' False, and UriKind.RelativeOrAbsolute matches neither branch and returns Nothing.
    ''' </summary>
    Public Function getUri(url As String, Optional parentUri As Uri = Nothing, Optional uriKind As UriKind = UriKind.Absolute, Optional throwException As Boolean = True) As Uri
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'returns a uriAbs or uriRel based upon the value passed in or a created one based on the suggested values in uriAbs and uriRel
        getUri = Nothing
        If uriKind = UriKind.Absolute Then
            If Uri.IsWellFormedUriString(url, UriKind.Absolute) Then
                getUri = New Uri(url)
            Else
                If Not parentUri Is Nothing AndAlso parentUri.IsFile Then
                    parentUri = New Uri(parentUri.AbsoluteUri)
                End If
                If Not Uri.TryCreate(parentUri, url, getUri) Then
                    If throwException Then Throw New uriCreationException(url, parentUri)
                End If
            End If
        ElseIf uriKind = UriKind.Relative Then
            If Uri.IsWellFormedUriString(url, UriKind.Absolute) Then
                getUri = New Uri(url)
                If Not parentUri Is Nothing AndAlso parentUri.IsAbsoluteUri Then
                    getUri = parentUri.MakeRelativeUri(getUri)
                End If
            ElseIf parentUri Is Nothing OrElse Not parentUri.IsAbsoluteUri Then
                If throwException Then Throw New uriCreationException(url, parentUri)
            ElseIf Uri.IsWellFormedUriString(url, UriKind.Relative) Then
                getUri = New Uri(parentUri, url)
                getUri = parentUri.MakeRelativeUri(getUri)
            Else
                If throwException Then Throw New uriCreationException(url, parentUri)
            End If
        End If
    End Function

    ''' <summary>
    ''' An absolute uri is passed to the string overload as its AbsoluteUri and a relative one as
    ''' its original text; Nothing throws or returns Nothing according to throwException.
    ''' </summary>
    Public Function getUri(uri As Uri, Optional parentUri As Uri = Nothing, Optional uriKind As UriKind = UriKind.Absolute, Optional throwException As Boolean = True) As Uri
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'returns a uriAbs or uriRel based upon the value passed in or a created one based on the suggested values in uriAbs and uriRel
        getUri = Nothing
        If uri Is Nothing Then
            If throwException Then Throw New uriCreationException("", parentUri)
        Else
            Dim url As String
            If uri.IsAbsoluteUri Then url = uri.AbsoluteUri Else url = uri.OriginalString
            getUri = getUri(url, parentUri, uriKind, throwException)
        End If

    End Function

    ''' <summary>
    ''' throwException defaults to True, so a bad url throws rather than returning False; pass False
    ''' to get a plain try pattern.
    ''' </summary>
    Public Function tryGetUri(ByRef uri As Uri, url As String, Optional parentUri As Uri = Nothing, Optional uriKind As UriKind = UriKind.Absolute, Optional throwException As Boolean = True) As Boolean
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'returns a uriAbs or uriRel based upon the value passed in or a created one based on the suggested values in uriAbs and uriRel
        uri = getUri(url, parentUri, uriKind, throwException)
        Return uri IsNot Nothing
    End Function

    Public Function tryGetUri(ByRef uri As Uri, relativeUri As Uri, Optional parentUri As Uri = Nothing, Optional uriKind As UriKind = UriKind.Absolute, Optional throwException As Boolean = True) As Boolean
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'returns a uriAbs or uriRel based upon the value passed in or a created one based on the suggested values in uriAbs and uriRel
        uri = getUri(relativeUri, parentUri, uriKind, throwException)
        Return uri IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns the resolved uri as text: AbsoluteUri in absolute mode and the original relative
    ''' text otherwise, or Nothing when resolution fails without throwing.
    ''' </summary>
    Public Function getUriValue(url As String, Optional parentUri As Uri = Nothing, Optional uriKind As UriKind = UriKind.Absolute, Optional throwException As Boolean = True) As String
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'returns a uriAbs or uriRel based upon the value passed in or a created one based on the suggested values in uriAbs and uriRel
        Dim uri As Uri
        uri = getUri(url, parentUri, uriKind, throwException)
        If uri Is Nothing Then
            Return Nothing
        Else
            If uriKind = UriKind.Absolute Then Return uri.AbsoluteUri Else Return uri.OriginalString
        End If
    End Function

    ''' <summary>
    ''' constructs a uri based on v1.BaseUri and V2.AbsolutePath
    ''' </summary>
    Public Function uriJoin(uriAbsoluteUri As Uri, uriAbsolutePath As Uri) As Uri
        Return New Uri(uriAbsoluteUri.AbsoluteUri.TrimEnd("/"c) + uriAbsolutePath.AbsolutePath)
    End Function

    ''' <summary>
    ''' constructs a uri based on v1.BaseUri and V2.AbsolutePath
    ''' </summary>
    Public Function uriJoin(uriAbsoluteUri As Uri, absolutePath As String) As Uri
        Return New Uri(uriAbsoluteUri.AbsoluteUri.TrimEnd("/"c) + absolutePath)
    End Function

    Public Function getReferenceFilePathFromUri(uri As Uri) As String
        Return getReferenceFilePathFromUri(uri.AbsoluteUri)
    End Function

    Public Function getReferenceFilePathFromUri(absoluteUri As String) As String
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'given the uri of the file, return the path to the file in the reference folder of the company data directory
        getReferenceFilePathFromUri = ""

        Dim i As Integer = absoluteUri.IndexOf("//")
        If i = -1 Then
            i = 1
        Else
            i += 2
        End If

        getReferenceFilePathFromUri = getApplicationCompanyDataDirectory() & IO.Path.DirectorySeparatorChar & "reference" & IO.Path.DirectorySeparatorChar & absoluteUri.Substring(i).Replace("/", "\")

        'if the filename is blank, making the name the default name as indicated
        Dim file As New IO.FileInfo(getReferenceFilePathFromUri)
        If file.Name = "" Then getReferenceFilePathFromUri += "defaultFileName"
    End Function

    ''' <summary>
    ''' Returns the text after the last '/', or the whole string when there is none, so 'a/b/c.xml'
    ''' gives 'c.xml'.
    ''' </summary>
    Public Function getDescriptionFromUri(uri As String) As String
        Dim i As Integer = uri.LastIndexOf("/")
        Return uri.Substring(i + 1)
    End Function

    Public Function getUriDocumentName(uri As Uri) As String
        Dim i As Integer = uri.LocalPath.LastIndexOf("/")
        Return uri.LocalPath.Substring(i + 1)
    End Function

    ''' <summary>
    ''' Takes the extension without its dot from the path part only, so a query string cannot affect
    ''' it; '/a/b.tar.gz' gives 'gz' and a path with no dot gives ''.
    ''' </summary>
    Public Function xmlGetUriExtension(uri As Uri) As String
        Dim i As Integer = uri.AbsolutePath.LastIndexOf(".")
        xmlGetUriExtension = ""
        If i > -1 Then xmlGetUriExtension = uri.AbsolutePath.Substring(i + 1)
    End Function

    Public Function getArchiveEntryFilePathFromUri(uri As Uri) As String
        '--------------------------------------------------------------------------------------------------------------------------------------------
        'given the a zip archive entry file uri, returns the path of the file relative to the archive file, i.e. "/[content_types].xml"
        Dim uriPath As String = uri.AbsolutePath
        ' Keeps the path from the third '/' onward, so '/a/b/c/d.xml' gives '/c/d.xml'; the path
        ' must contain at least three slashes.
        Dim index As Integer = getNthIndex(uriPath, "/"c, 3)
        getArchiveEntryFilePathFromUri = uriPath.Substring(index)
    End Function

    ''' <summary>
    ''' Absolute uris give AbsoluteUri and relative ones give their original text, since AbsoluteUri
    ''' throws for a relative uri.
    ''' </summary>
    Public Function getHref(uri As Uri) As String
        If uri.IsAbsoluteUri Then
            Return uri.AbsoluteUri
        Else
            Return uri.OriginalString
        End If
    End Function

    ''' <summary>
    ''' When xmlHrefSplit succeeds, its href part is resolved against baseUri and '#' plus its
    ''' bookmark is appended, even for an empty bookmark; otherwise the result is ''.
    ''' </summary>
    Public Function getAbsoluteHref(baseUri As Uri, hrefValue As String) As String
        'gets a full reference based upon the href. whatever is in origin is eliminated.
        Dim href2 As String = ""
        Dim bookmark As String = ""
        If xmlHrefSplit(hrefValue, href2, bookmark) Then
            Dim uriHref2 As New Uri(baseUri, href2)
            getAbsoluteHref = uriHref2.AbsoluteUri + "#" + bookmark
        Else
            getAbsoluteHref = ""
        End If

    End Function
#End Region

#Region "bit array"
    Public Function isZipUri(uri As Uri) As Boolean
        isZipUri = False
        If uri.IsFile Then
            isZipUri = (IO.Directory.GetParent(uri.LocalPath).Extension.ToLower = ".zip")
        Else
            isZipUri = False
        End If
    End Function

    ''' <summary>
    ''' bitIndex counts from 1. The array gets ceiling(bitIndex / 64) elements and only the last one
    ''' has a bit set: 1 gives {1}, 64 gives {2^63} and 65 gives {0, 1}, while 0 gives {0} with no
    ''' bit set.
    ''' </summary>
    Public Function getULongArray(bitIndex As Integer) As ULong()
        'gets a bit array with the correct bit set and as many uLongs as are required
        Dim arrayIndex As Integer = CInt(Math.Ceiling(bitIndex / 64) - 1)
        Dim innerBitIndex As Integer
        Dim uLong64 As UInt64
        If arrayIndex = -1 Then
            arrayIndex = 0
            uLong64 = 0
        Else
            innerBitIndex = bitIndex - arrayIndex * 64 - 1
            uLong64 = CType(2 ^ innerBitIndex, UInt64)
        End If

        Dim rv(arrayIndex) As ULong
        rv(arrayIndex) = uLong64
        Return rv
    End Function

    ''' <summary>
    ''' Writes each ULong in hex, comma-separated with the lowest index first, so {5, 10} gives
    ''' '5,A'. With trim, trailing zero elements are dropped but element 0 is always kept, so {5, 0,
    ''' 0} gives '5'.
    ''' </summary>
    Public Function uLongsToHex(uLongs() As ULong, Optional trim As Boolean = True) As String

        uLongsToHex = ""
        Dim iterator As Integer = uLongs.GetLength(0) - 1

        If trim Then
            For iterator = iterator To 1 Step -1
                If uLongs(iterator) > 0 Then Exit For
            Next
        End If

        For index As Integer = 0 To iterator
            uLongsToHex = stringAdd(uLongsToHex, Hex(uLongs(index)), ",")
        Next
    End Function

    ''' <summary>
    ''' Inverse of uLongsToHex: each comma-separated part is parsed as base 16, so '5,A' gives {5,
    ''' 10}.
    ''' </summary>
    Public Function hexToUlongs(hexValues As String) As ULong()
        Dim array() As String = hexValues.Split(","c)
        Dim ulongArray(array.Count - 1) As ULong
        For index As Integer = 0 To array.Count - 1
            ulongArray(index) = Convert.ToUInt64(array(index), 16)
        Next
        Return ulongArray
    End Function

#End Region

End Module
