' Downloads web files and splits submission text into documents. getFile starts an asynchronous
' download on the shared WebClient into a random file under the user's app-data folder. It raises
' startWebFileLoad before the download and, through webReadCompleted, completeWebFile afterwards.
' The webclient, form and status fields are reused, so each getFile call replaces what the
' previous call set. downloadFile instead blocks on its own WebClient until completion and
' rethrows any download error. getListOfEdgarSubmissionDocuments wraps each <DOCUMENT> element in
' a classEdgarSubmissionDocument.
Imports System.IO
Imports System.Net
Imports System.Threading


Public Class classLibraryEdgar
    Public Property webFileLoadComplete As Boolean

    ' Event provides the webFileArgs parameter that includes the classWebFile parameter where
    ' the resulting local file name is stored in the classWebFile
    Public Event startWebFileLoad As EventHandler(Of webFileArgs)

    Public Event progressWebFileLoad As EventHandler(Of System.Net.DownloadProgressChangedEventArgs)

    ' Event provides the webFileArgs parameter that includes the classWebFile parameter where
    ' the resulting local file name is stored in the classWebFile
    Public Event completeWebFile As EventHandler(Of webFileArgs)

    ''' <summary>
    ''' WithEvents lets webReadCompleted attach through Handles; this one instance serves every
    ''' getFile call.
    ''' </summary>
    Private WithEvents webclient As New WebClient

    Private form As Windows.Forms.Form
    Private rpbStatus As C1.Win.Ribbon.RibbonProgressBar
    Private rlStatus As C1.Win.Ribbon.RibbonLabel

    ' Copy the file from the URI in classWebFile to a temporary file
    ' Store the temporary file name in the classWebFile
    Public Function getFile(ByVal webFile As classWebFile,
                   Optional ByVal myForm As Windows.Forms.Form = Nothing,
                   Optional ByVal myRpbStatus As C1.Win.Ribbon.RibbonProgressBar = Nothing,
                   Optional ByVal myRlStatus As C1.Win.Ribbon.RibbonLabel = Nothing) As Boolean
        ' The result is True as soon as the download starts; success or failure arrives later
        ' through completeWebFile.
        getFile = True
        form = myForm

        rpbStatus = myRpbStatus
        rlStatus = myRlStatus

        If (form IsNot Nothing) Then
            ' Removing before adding keeps a single progress handler attached across repeated
            ' calls; removing a handler that is not attached does nothing.
            RemoveHandler webclient.DownloadProgressChanged, AddressOf webProgress
            AddHandler webclient.DownloadProgressChanged, AddressOf webProgress
        Else
            RemoveHandler webclient.DownloadProgressChanged, AddressOf webProgress
        End If

        webFileLoadComplete = False

        Dim webFileArgs As New webFileArgs With {
            .webFile = webFile
        }

        RaiseEvent startWebFileLoad(Me, webFileArgs)

        ' The path is stored on webFile before the download starts, so completeWebFile listeners
        ' receive the local file name in the args.
        webFile.tempFileName = Windows.Forms.Application.UserAppDataPath +
                               IO.Path.DirectorySeparatorChar + IO.Path.GetRandomFileName()

        ' Use this version for separate completion routines for each file copy
        webclient.DownloadFileAsync(webFile.uri, webFile.tempFileName, webFile)

    End Function     ' Function getFile

    ' Cancel the file read in process
    Public Sub cancelWebFileLoad()

        ' CancelAsync is only called while a download is running, but completeWebFile is raised
        ' here either way, with cancelled set and no webFile in the args.
        If webclient.IsBusy() Then
            webclient.CancelAsync()
        End If

        ' Notify of completion
        webFileLoadComplete = False

        Dim webFileArgs As New webFileArgs With {
            .cancelled = True
        }
        RaiseEvent completeWebFile(Me, webFileArgs)

    End Sub 'cancelWebFileLoad

    Private Sub webProgress(sender As Object, e As DownloadProgressChangedEventArgs)
        If (rpbStatus IsNot Nothing) Then
            ' Progress events may arrive off the UI thread, so the bar is set through form.Invoke;
            ' the handler is only attached when a form was supplied.
            form.Invoke(
                New Action(
                    Sub()
                        rpbStatus.Value = e.ProgressPercentage
                    End Sub
                )
            )
        End If
    End Sub     ' sub webProgress

    Private Sub webReadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles webclient.DownloadFileCompleted
        ' UserState is the classWebFile passed to DownloadFileAsync, which ties this completion to
        ' the requested file.
        Dim webFile As classWebFile = e.UserState
        Dim args As New webFileArgs

        Do
            Try
                ' An error is reported the same way as a cancellation, so listeners check a single
                ' flag for any unsuccessful download.
                args.cancelled = e.Cancelled OrElse e.Error IsNot Nothing
                args.webFile = webFile

                ' Notify of completion
                webFileLoadComplete = Not args.cancelled
                RaiseEvent completeWebFile(Me, args)
                Exit Do
            Catch ex As Exception
                ' If a completeWebFile listener throws, Retry raises the event again with the same
                ' args, and Cancel stops.
                If (libCommon._messageBox.Show(ex.Message, "Web file error" + vbNewLine + ex.Message,
                        MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation,
                        MessageBoxDefaultButton.Button1) = DialogResult.Cancel) Then
                    Exit Do
                End If
            End Try
        Loop

    End Sub


    ' Download a single file
    Public Sub downloadFile(uri As Uri, destination As String)
        Using webclient As New WebClient
            AddHandler webclient.DownloadProgressChanged, AddressOf handleDownloadProgress
            Dim downloadError As Exception = Nothing
            ' The error is captured into a local so it can be rethrown on the calling thread after
            ' the wait.
            AddHandler webclient.DownloadFileCompleted, Sub(sender, e) downloadError = e.Error
            AddHandler webclient.DownloadFileCompleted, AddressOf handleDownloadComplete

            ' syncObject is both the lock and the UserState. Taking the lock before starting means
            ' Monitor.Wait is already waiting, with the lock released, before
            ' handleDownloadComplete can lock and pulse it.
            Dim syncObject As New Object
            SyncLock syncObject
                webclient.DownloadFileAsync(uri, destination, syncObject)
                Monitor.Wait(syncObject)
            End SyncLock
            If (downloadError IsNot Nothing) Then
                Throw downloadError
            End If
        End Using
    End Sub

    Public Sub handleDownloadComplete(sender As Object, args As System.ComponentModel.AsyncCompletedEventArgs)
        ' This requires UserState to be the object that downloadFile is waiting on.
        SyncLock args.UserState
            Monitor.Pulse(args.UserState)
        End SyncLock
    End Sub

    Public Sub handleDownloadProgress(sender As Object, args As DownloadProgressChangedEventArgs)

    End Sub

    ' Get a list of all the EDGAR submission files from a submission text file
    Public Function getListOfEdgarSubmissionDocuments(s As String) As List(Of classEdgarSubmissionDocument)

        ' With no <DOCUMENT> element found, this empty list is returned.
        getListOfEdgarSubmissionDocuments = New List(Of classEdgarSubmissionDocument)

        Dim n As Integer = 0

        ' The same n is passed to every call, and the loop relies on each search resuming after
        ' the previous match until Nothing comes back.
        Dim sDoc = libCommon.moduleXML.getElementString(s, "<DOCUMENT>", "</DOCUMENT>", n, True)
        If (sDoc IsNot Nothing) Then

            getListOfEdgarSubmissionDocuments = New List(Of classEdgarSubmissionDocument)

            Do While (sDoc IsNot Nothing)
                getListOfEdgarSubmissionDocuments.Add(New classEdgarSubmissionDocument(sDoc))

                sDoc = libCommon.moduleXML.getElementString(s, "<DOCUMENT>", "</DOCUMENT>", n, True)

            Loop
        End If

    End Function

End Class
