' Combines the progress of several weighted jobs into one value, shown on a ribbon progress bar
' and a taskbar progress indicator. Each classItem raises update when its completed units change,
' and the reporter then recomputes a weight-averaged percentage over all items. Adding the first
' item activates the display with a new global cancellation source, and the cancel button cancels
' that source. Removing the last item disables cancel and starts a timer that hides the indicators
' on the UI context captured at construction, unless activate stops the timer first.
Imports C1.Win.Ribbon
Imports System.Timers
Imports System.Linq

Public Class classProgressReporter : Implements IDisposable
    ''' <summary>
    ''' Job record. Only setting jobUnitsComplete raises update, so a change to the title, weight or
    ''' total shows only after the next completed-units change or add call.
    ''' </summary>
    Public Class classItem
        Private _jobUnitsComplete As Long
        Private _jobTitle As String
        Private _weight As Integer
        Private _jobUnitsTotal As Long

        Public Property jobTitle As String
            Get
                Return _jobTitle
            End Get
            Set(value As String)
                _jobTitle = value

            End Set
        End Property
        Public Property weight As Integer
            Get
                Return _weight
            End Get
            Set(value As Integer)
                _weight = value


            End Set
        End Property
        Public Property jobUnitsComplete() As Long
            Get
                Return _jobUnitsComplete
            End Get
            Set(value As Long)
                _jobUnitsComplete = value
                RaiseEvent update(Me, System.EventArgs.Empty)
            End Set
        End Property
        Public Property jobUnitsTotal() As Long
            Get
                Return _jobUnitsTotal
            End Get
            Set(value As Long)
                _jobUnitsTotal = value

            End Set
        End Property

        ''' <summary>
        ''' A fraction from 0 to 1, not a percent: 50 of 200 units gives 0.25. With a total of 0 or
        ''' less it returns the integer 0.
        ''' </summary>
        Public ReadOnly Property percentComplete As Object
            Get
                If jobUnitsTotal > 0 Then
                    Return CSng(_jobUnitsComplete / jobUnitsTotal)
                Else
                    Return 0
                End If
            End Get
        End Property
        Public Event update As EventHandler(Of EventArgs)
        Public Sub New(jobTitle As String, weight As Integer, jobUnitsComplete As Long, jobUnitsTotal As Long, Optional isStreamJob As Boolean = False)

            Me.jobTitle = jobTitle
            Me.weight = weight
            Me.jobUnitsComplete = jobUnitsComplete
            Me.jobUnitsTotal = jobUnitsTotal

            ' Stream jobs follow the shared xmlUrlResolver: each of its updates sets the completed
            ' units to bytesPercentComplete times jobUnitsTotal, which in turn raises update.
            If isStreamJob Then
                AddHandler xmlUrlResolver.update, AddressOf xmlUrlResolver_update
            End If
        End Sub

        Private Sub xmlUrlResolver_update(sender As Object, e As xmlUrlResolverEventArgs)
            Me.jobUnitsComplete = e.bytesPercentComplete * jobUnitsTotal
        End Sub
    End Class
    Private WithEvents timer As New System.Timers.Timer(2000)
    Public sw As New Stopwatch

    Public taskBarButton As C1.Win.C1Win7Pack.C1TaskbarButton
    Public rpb As C1.Win.Ribbon.RibbonProgressBar
    Public rbCancel As C1.Win.Ribbon.RibbonButton
    ''' <summary>
    ''' remove replaces this bag with a filtered copy, so the loops here iterate ToArray snapshots.
    ''' </summary>
    Private items As New Concurrent.ConcurrentBag(Of classItem)
    Private uiContext As Threading.SynchronizationContext

    Public Sub New(taskBarButton As C1.Win.C1Win7Pack.C1TaskbarButton, rpb As C1.Win.Ribbon.RibbonProgressBar, rbCancel As RibbonButton, Optional hideOnInitialization As Boolean = True)
        Me.taskBarButton = taskBarButton
        Me.rpb = rpb
        Me.rbCancel = rbCancel
        ' Captured on the constructing thread; when there is none, the timer hides the indicators
        ' on its own thread.
        uiContext = Threading.SynchronizationContext.Current

        taskBarButton.ProgressIndicator.Hide()

        If hideOnInitialization Then
            deactivate()
        End If

        AddHandler rbCancel.Click, AddressOf rbCancel_Click

        refreshGraphics()
    End Sub

    Private Sub refreshGraphics()
        Using cvg As New classVectorGraphics
            rbCancel.SmallImage = cvg.getResourceImage(My.Resources.svgCancel, defaultSmallImageSizeInTwips)
        End Using
    End Sub

    Public Sub activate()
        ' Stopping the timer first keeps a pending hide from removing the indicators of a job that
        ' starts within the two-second delay.
        timer.Stop()

        ' Each activation replaces the shared source, so the cancel button cancels only tokens
        ' taken from the newest source.
        globalCancellationTokenSource = New Threading.CancellationTokenSource

        rbCancel.Enabled = True

        rpb.Value = 0
        rpb.Visible = True
        rbCancel.Visible = True

        taskBarButton.ProgressIndicator.Value = 0
        taskBarButton.ProgressIndicator.Show()
    End Sub

    Private Sub deactivate()
        rbCancel.Enabled = False
        ' The indicators stay visible until the timer fires. System.Timers.Timer repeats by
        ' default, so it keeps firing every two seconds until activate or Dispose stops it.
        timer.Start()
    End Sub

    Private Sub timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles timer.Elapsed
        If uiContext IsNot Nothing Then
            uiContext.Post(AddressOf hideIndicators, Nothing)
        Else
            hideIndicators(Nothing)
        End If
    End Sub

    Private Sub hideIndicators(state As Object)
        ' Checked again on the posted side because activate may have stopped the timer after
        ' Elapsed queued this call.
        If Not timer.Enabled Then Return
        rpb.Visible = False
        rbCancel.Visible = False

        taskBarButton.ProgressIndicator.Hide()
    End Sub

    Public Sub rbCancel_Click(sender As Object, e As EventArgs)
        If globalCancellationTokenSource IsNot Nothing Then
            globalCancellationTokenSource.Cancel()
        End If
    End Sub
    Public Sub add(ParamArray itemArray As classItem())
        ' Only the change from empty to non-empty activates, so adding to a running set keeps the
        ' current cancellation source.
        If Me.items.Count = 0 Then
            activate()
        End If

        For Each item As classItem In itemArray
            Me.items.Add(item)
            AddHandler item.update, AddressOf item_update
        Next

        update()
    End Sub

    Public Sub remove(ParamArray itemArray As classItem())
        For Each item As classItem In itemArray
            RemoveHandler item.update, AddressOf item_update
            Dim removedItem As classItem = item
            ' Removal is by reference; an item that is not in the bag leaves the contents
            ' unchanged.
            Me.items = New Concurrent.ConcurrentBag(Of classItem)(Me.items.Where(Function(i) i IsNot removedItem))
        Next

        If Me.items.Count = 0 Then
            deactivate()
        End If
    End Sub
    Public Sub clear()
        ' Iterates a snapshot because remove replaces the bag.
        For Each item As classItem In items.ToArray
            remove(item)
        Next
    End Sub
    Private Sub item_update(sender As Object, e As EventArgs)
        update()
    End Sub
    ''' <summary>
    ''' Takes each item's fraction weighted by its share of the total weight, then scales to 0 to
    ''' 100. With weights 1 and 3 at 0.5 and 0.1, the sum is (0.5 + 0.3) / 4 = 0.2, shown as 20. The
    ''' taskbar indicator copies the bar's value.
    ''' </summary>
    Private Sub update()
        Dim itemsTotalWeight As Long
        For Each item As classItem In items.ToArray
            itemsTotalWeight += item.weight
        Next

        Dim totalPercent As Single
        For Each item As classItem In items.ToArray
            totalPercent += (item.weight * item.percentComplete) / itemsTotalWeight
        Next

        rpb.Value = forceBetween(0.0F, 100.0F, totalPercent * 100.0F)
        taskBarButton.ProgressIndicator.Value = rpb.Value
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only stops the timer; the flag makes later calls skip that step.
        If Not disposedValue Then
            timer.Stop()
        End If

        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
    Private disposedValue As Boolean
End Class
