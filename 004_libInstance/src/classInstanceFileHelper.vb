Imports clXBRL
Imports System.Windows.Forms
Imports C1.Win.C1Win7Pack
Imports libCommon
Imports System.Xml.Linq
Imports System.IO
Imports System.Threading.Tasks

''' <summary>
''' Shared file commands for a classInstance held by the caller. Most take the instance ByRef so
''' they can replace or clear the caller's reference, and they return False when the user
''' cancels or the step fails.
''' </summary>
Public Class classInstanceFileHelper
    ''' <summary>
    ''' Commands dispatched by tryAction.
    ''' </summary>
    Enum enumAction
        open
        save
        saveAs
        close
        [new]
        importFile
        importWeb
    End Enum
    ''' <summary>
    ''' Returns False and leaves instance untouched when the user cancels the save prompt.
    ''' </summary>
    Public Shared Function newInstance(ByRef instance As classInstance) As Boolean
        '------------------------------------------------------------------
        'if the current instance has changed, query the user to save it,
        'if then open a new instance editor
        '------------------------------------------------------------------
        Return [new](instance)
    End Function


    ''' <summary>
    ''' The caller's reference is replaced only when the file parses and tryGet succeeds. On
    ''' cancel or failure the caller keeps the old instance, which the prompt has already saved
    ''' or let go.
    ''' </summary>
    Private Shared Function open(ByRef instance As classInstance) As Boolean
        Dim msg As String
        Dim bButtons As MessageBoxButtons
        Dim eDefaultButton As MessageBoxDefaultButton
        Dim eAnswer As DialogResult
        Dim strFileName As String = Nothing
        Dim docInstance As XDocument
        Dim newInstance As classInstance

        'set the default button
        eDefaultButton = MessageBoxDefaultButton.Button1

        'first make sure the existing instance has saved changes
        'if the user cancels the save then do not open a new instance
        If Not querySaveModifiedFile(instance) Then Return False

        'set the answer to retry to allow the initial loop iteration
        eAnswer = DialogResult.Retry
        'note: loop allows user to retry if open error occurs
        While eAnswer = DialogResult.Retry
            'if the user selects a file then load the instance document
            If tryGetOpenFileName(strFileName) = False Then Exit While
            Try
                'Load the XML document, if the load is successful, then
                docInstance = XDocument.Load(strFileName)

                'create an instance, then load it from the document
                If classInstance.tryGet(newInstance, docInstance) Then
                    ' Save writes back to the file the instance came from.
                    newInstance.fileName = strFileName
                    'set the instance value to the new instance editor
                    instance = newInstance
                    Return True
                Else
                    ' A document that parses but is rejected by tryGet ends here with no retry
                    ' prompt.
                    Return False
                End If
            Catch ex As Exception
                msg = ex.Message
                'ask the user if they want to try again
                bButtons = MessageBoxButtons.RetryCancel
                ' Retry goes back to the file dialog and Cancel ends the loop with False.
                eAnswer = _messageBox.Show(msg, "Open file error", bButtons, MessageBoxIcon.Question, eDefaultButton)

            End Try
        End While
        Return False
    End Function
    ''' <summary>
    ''' Writes to instance.fileName and repeats until the save succeeds or the user picks
    ''' Cancel.
    ''' </summary>
    Private Shared Function save(ByRef instance As classInstance) As Boolean
        Dim eAnswer As DialogResult
        Dim ex As Exception

        eAnswer = DialogResult.Retry
        While eAnswer = DialogResult.Retry
            Try
                instance.save()
                Return True
            Catch ex
                Dim x = getErrorMessage(ex, "Error saving instance file", TaskDialogCommonButtons.Retry Or TaskDialogCommonButtons.Cancel)
                ' Any answer other than Cancel retries the save.
                If x.Show = TaskDialogResult.Cancel Then
                    eAnswer = DialogResult.Cancel
                Else
                    eAnswer = DialogResult.Retry
                End If
            End Try
        End While
        Return False
    End Function
    Private Shared Function saveAs(ByRef instance As classInstance) As Boolean
        Dim oDocument As FileInfo
        Dim eAnswer As DialogResult
        Dim dialogSave As New SaveFileDialog()
        Dim ex As Exception

        ' Preselects the current name, which is empty for a never-saved instance.
        dialogSave.FileName = instance.fileName
        dialogSave.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
        dialogSave.DefaultExt = "xml"

        eAnswer = DialogResult.Retry
        While eAnswer = DialogResult.Retry
            Try
                ' Read inside the loop so a retry opens in the folder the setting holds at
                ' that moment, with My Documents passed as the fallback.
                Dim strDirName As String = user.getDirectoryName("instanceFileDirectory", FileIO.SpecialDirectories.MyDocuments)

                dialogSave.InitialDirectory = strDirName
                dialogSave.Title = "Save File"

                If dialogSave.ShowDialog = DialogResult.OK Then
                    'set the local filename property to the selected filename
                    instance.fileName = dialogSave.FileName

                    ' Save document
                    If Not save(instance) Then Return False

                    ' The folder is remembered only after the save call, so a cancelled dialog
                    ' leaves the setting as it was.
                    oDocument = New FileInfo(instance.fileName)
                    'save the directory in the user settings
                    user.settings.setValue("instanceFileDirectory", oDocument.DirectoryName)
                    Return True
                Else
                    'user selected cancel
                    Return False
                End If
            Catch ex
                ' Retry shows the save dialog again and Cancel returns False.
                eAnswer = _messageBox.Show(ex.Message, "File save error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            End Try
        End While
        Return False

    End Function
    ''' <summary>
    ''' Writes the downloaded submission to a zip file chosen by the user. Returns False for a
    ''' Nothing filing or a cancelled dialog.
    ''' </summary>
    Private Shared Function zipArchiveSaveAs(ByRef filing As libEdgar.classEdgarFiling) As Boolean
        '----------------------------------------------------------------
        'save the submission archive to a zip file
        '----------------------------------------------------------------
        Dim eAnswer As DialogResult
        Dim dialogSave As New SaveFileDialog()
        Dim strDirName As String
        Dim docInfo As FileInfo
        Dim stream As FileStream
        Dim memStream As MemoryStream

        'if the filing is null, then return False
        If IsNothing(filing) Then Return False

        'set the answer to retry to allow the initial loop iteration
        eAnswer = DialogResult.Retry

        ' The guessed name is only the dialog default. It is replaced by the path the user
        ' picks.
        filing.archiveFileName = filing.guessArchiveFileName()

        strDirName = user.getDirectoryName("submissionFileDirectory", FileIO.SpecialDirectories.MyDocuments)

        dialogSave.Filter = "zip files (*.zip)|*.zip|All files (*.*)|*.*"
        dialogSave.DefaultExt = "zip"

        dialogSave.InitialDirectory = strDirName
        dialogSave.Title = "Save File"
        dialogSave.FileName = filing.archiveFileName

        'note: loop allows user to retry if save error occurs
        While eAnswer = DialogResult.Retry
            Try
                If dialogSave.ShowDialog = DialogResult.OK Then
                    'set the local filename property to the selected filename
                    filing.archiveFileName = dialogSave.FileName

                    ' Save document
                    stream = New FileStream(filing.archiveFileName, FileMode.Create, FileAccess.Write)
                    ' FileMode.Create truncates an existing file. The overwrite question comes
                    ' from the save dialog.
                    Using stream
                        memStream = filing.toZip()
                        memStream.WriteTo(stream)
                        stream.Close()
                    End Using
                    memStream.Close()

                    ' The folder is stored only after the zip is fully written.
                    docInfo = New FileInfo(dialogSave.FileName)
                    'save the directory in the user settings
                    user.settings.setValue("submissionFileDirectory", docInfo.DirectoryName)

                    Return True
                Else
                    'user selected cancel
                    Return False
                End If
            Catch ex As Exception
                ' Any answer other than Cancel shows the dialog again.
                Dim ans = getErrorMessage(ex, "Error saving submission file", TaskDialogCommonButtons.Retry Or TaskDialogCommonButtons.Cancel)
                If ans.Show = TaskDialogResult.Cancel Then
                    eAnswer = DialogResult.Cancel
                Else
                    eAnswer = DialogResult.Retry
                End If
            End Try
        End While
        Return False
    End Function
    ''' <summary>
    ''' Disposes and clears the caller's reference only when the save prompt was not cancelled.
    ''' On False the instance is still open.
    ''' </summary>
    Private Shared Function close(ByRef instance As classInstance) As Boolean
        If querySaveModifiedFile(instance) Then
            If Not IsNothing(instance) Then instance.Dispose()
            instance = Nothing
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The old instance is disposed before the reference is replaced, so the caller never keeps
    ''' a disposed object.
    ''' </summary>
    Private Shared Function [new](ByRef instance As classInstance) As Boolean
        'before creating a new template and value editor instance
        'make sure the user has the option to save the existing file
        If querySaveModifiedFile(instance) = False Then Return False
        ' A Nothing instance passes the prompt and simply gets a fresh instance.
        If Not IsNothing(instance) Then
            instance.Dispose()
        End If

        'create a new instance
        instance = New classInstance()

        'if successful, return True;
        Return True
    End Function
    Private Shared Function importWeb(ByRef instance As classInstance) As Boolean

        ' The save prompt runs before the download form, so cancelling it skips the download.
        If querySaveModifiedFile(instance) = False Then Return False

        Dim fin As New libEdgar.formEdgar
        fin.ShowDialog()
        If fin.cancelled Then
            'user cancelled
            Return False
        End If
        ' Saving the zip is optional. The import continues whether the save succeeds, fails or
        ' is declined. The prompt names the zip by the guess the save dialog also starts from.
        fin.filing.archiveFileName = fin.filing.guessArchiveFileName()
        Dim eDiagResult = _messageBox.Show("Save the " & fin.filing.archiveFileName & " zip file?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        If eDiagResult = DialogResult.Yes Then zipArchiveSaveAs(fin.filing)

        'set the answer to retry to allow the initial loop iteration
        eDiagResult = DialogResult.Retry

        'note: loop allows user to retry if open error occurs
        While eDiagResult = DialogResult.Retry
            'if the user selects a file then load the instance document
            Try
                Dim newInstance As classInstance = Nothing
                ' toZip runs again on every retry. An unsaved zip keeps the guessed name, taken
                ' as a file in the current folder to give the zip's entries an absolute base.
                If classInstance.tryGet(newInstance, fin.filing.toZip, New Uri(Path.GetFullPath(fin.filing.archiveFileName))) Then
                    instance = newInstance
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                'ask the user if they want to try again
                eDiagResult = _messageBox.Show(ex.Message, "Import file error", MessageBoxButtons.RetryCancel,
                                               MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            End Try
        End While
        Return False

    End Function
    ''' <summary>
    ''' Returns True when there is nothing to save, the user saved, or the user chose No. It
    ''' returns False only on Cancel.
    ''' </summary>
    Public Shared Function querySaveModifiedFile(ByRef instance As classInstance) As Boolean
        Dim eAnswer As DialogResult = System.Windows.Forms.DialogResult.Retry

        If IsNothing(instance) Then Return True
        'if no changes have been made then return
        If Not instance.hasChanged Then Return True

        ' A failed or cancelled save sets Retry, so the question is asked again instead of the
        ' changes being lost.
        While eAnswer = System.Windows.Forms.DialogResult.Retry
            eAnswer = _messageBox.Show("Save the current file?", "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If eAnswer = DialogResult.Yes Then
                'if the file name doesn't exist then call saveAs;
                If String.IsNullOrEmpty(instance.fileName) Then
                    If saveAs(instance) = False Then
                        eAnswer = DialogResult.Retry
                    End If
                ElseIf save(instance) = False Then
                    'if the file name exists then call save
                    eAnswer = DialogResult.Retry
                End If
            End If
        End While
        'if not the cancel button, then return true.  Cancel button, then retuned false
        Return Not eAnswer = DialogResult.Cancel
    End Function
    ''' <summary>
    ''' The settings key keeps a separate last folder per file type. Zips use
    ''' "submissionArchiveDirectory" and XML files use "documentDirectory".
    ''' </summary>
    Private Shared Function tryGetOpenFileName(ByRef fileName As String,
                                               Optional filter As String = "XML file|*.xml",
                                               Optional userDirectorySettingKey As String = "documentDirectory",
                                               Optional fileTypeTitle As String = Nothing) As Boolean
        Dim dlg As New OpenFileDialog()
        Dim eResult As DialogResult
        Dim userDir As String = Nothing

        dlg.Filter = filter
        If String.IsNullOrEmpty(fileTypeTitle) Then fileTypeTitle = Application.ProductName

        eResult = DialogResult.Retry
        While eResult = DialogResult.Retry
            Try
                userDir = user.settings.getString(userDirectorySettingKey, Nothing)

                'make sure we have a valid directory
                If String.IsNullOrEmpty(userDir) OrElse Not Directory.Exists(userDir) Then
                    ' Used when no folder is stored or the stored folder no longer exists.
                    userDir = FileIO.SpecialDirectories.MyDocuments
                End If

                dlg.InitialDirectory = userDir
                ' With no title given, a product name "X" gives "Open X file".
                dlg.Title = "Open " & fileTypeTitle & " file"

                'show the dialog
                eResult = dlg.ShowDialog()

                If eResult = DialogResult.OK Then

                    ' fileName is written only when the dialog returns OK.
                    fileName = dlg.FileName
                    ' Document exists
                    Dim oDirInfo As New FileInfo(fileName)
                    'save the directory in the user settings
                    user.settings.setValue(userDirectorySettingKey, oDirInfo.DirectoryName)

                    Return True
                Else
                    'user selected cancel
                    Return False
                End If
            Catch ex As Exception
                Dim answer = getErrorMessage(ex, "Error opening " & fileTypeTitle & " file", TaskDialogCommonButtons.Retry Or TaskDialogCommonButtons.Cancel)
                If answer.Show = TaskDialogResult.Cancel Then
                    eResult = DialogResult.Cancel
                Else
                    eResult = DialogResult.Retry
                End If
            End Try
        End While
        Return False
    End Function
    ''' <summary>
    ''' Returns the caller's instance as it stands after the command (an Async function cannot take
    ''' it ByRef): the same one when the user cancels or a step fails, the new one after open, new
    ''' or an import, Nothing after close. Only importFile awaits.
    ''' </summary>
    Shared Async Function tryAction(instance As classInstance, action As enumAction) As Task(Of classInstance)

        Select Case action
            Case enumAction.open
                open(instance)
            Case enumAction.save
                ' A never-saved instance has no file name yet, so Save asks for one as Save As does.
                If String.IsNullOrEmpty(instance.fileName) Then saveAs(instance) Else save(instance)
            Case enumAction.saveAs
                saveAs(instance)
            Case enumAction.close
                close(instance)
            Case enumAction.[new]
                [new](instance)
            Case enumAction.importWeb
                importWeb(instance)
            Case enumAction.importFile
                ' As importWeb: the save prompt first, and the instance is kept when the import is cancelled.
                If querySaveModifiedFile(instance) Then instance = If(Await importFile(), instance)
            Case Else
                Throw New Exception("Missing classInstanceFileHelper.enumAction")
        End Select
        Return instance

    End Function
    ''' <summary>
    ''' Returns the loaded instance, or Nothing on cancel. It does not ask to save the current
    ''' instance.
    ''' </summary>
    Shared Async Function importFile() As Task(Of classInstance)
        Dim strFileName As String
        Dim answer As DialogResult
        Dim instance As classInstance
        Dim xbrlEntryName As String
        Dim xbrlDoc As clXBRL.classXbrl

        'set the answer to retry to allow the initial loop iteration
        'note: loop allows user to retry if error occurs
        answer = DialogResult.Retry
        While answer = DialogResult.Retry
            Try
                'if the user selects a file then load the instance document
                If tryGetOpenFileName(strFileName, "ZIP file|*.zip", "submissionArchiveDirectory", "Zipped submission file") Then
                    xbrlEntryName = Nothing
                    ' A zip with no XBRL entry shows its error with the retry prompt.
                    If tryGetXbrlEntryName(xbrlEntryName, strFileName, True) Then
                        ' The entry name is appended to the zip path. For example, C:\f\a.zip
                        ' and r.xml give C:\f\a.zip\r.xml.
                        Dim xbrlUri As New Uri(Path.Combine(strFileName, xbrlEntryName))

                        xbrlDoc = Await clXBRL.classXbrl.getAsync(New classXmlRetriever, xbrlUri)
                        ' Thrown so that an empty result reaches the retry prompt.
                        If IsNothing(xbrlDoc) Then Throw New Exception("Invalid instance file")
                        ' getAsync does not throw: a filing that fails to load carries its exception.
                        If xbrlDoc.exception IsNot Nothing Then Throw xbrlDoc.exception

                        'now load the instance from the doc
                        xbrlSpec.updateXbrlSpecification(xbrlDoc)
                        xbrlDoc.xbrlSchema.mergeDataTypes(True)
                        instance = New classInstance
                        Await instance.loadAsync(xbrlDoc)
                        Return instance
                    Else
                        Throw New Exception("No XBRL instance document in " & strFileName)
                    End If
                Else
                    'user selected cancel
                    Return Nothing
                End If
            Catch ex As Exception
                'ask the user if they want to try again
                answer = _messageBox.Show(ex.Message, "Import file error", MessageBoxButtons.RetryCancel,
                                               MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            End Try
        End While

        Return Nothing

    End Function

End Class
