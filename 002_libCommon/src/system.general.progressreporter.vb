''' <summary>
''' Progress sink whose methods do nothing until the shared progressReporter instance has been set.
''' The integer report scales a percentage by the axis ratio and passes the result to
''' setTargetProgress, the string report only counts calls, and resetDots zeroes the counters on the
''' shared instance.
''' </summary>
Public Class classProgressReporter
    Implements IProgress(Of String)

    Public Shared progressReporter As classProgressReporter

    Private percentCompleteDot As Integer = 0

    Private progressCount As Integer = 0

    Public Shared percentDot As Integer = 0

#Region "shared functions"


    Public Shared Sub resetDots()
        If Not progressReporter Is Nothing Then
            percentDot = 0
            progressReporter.percentCompleteDot = 0
            progressReporter.progressCount = 0
        End If
    End Sub
#End Region

#Region "ReportProgress"
    Public Sub ReportProgress(value As Integer, axisInfo As moduleTargetHelper.structAxisInfo)
        'updates the progress bar using a % complete information which is then applied to the axis size
        '-------------------------------------------------------------------------------------------------------------------
        Dim newReportedDot As Integer
        ' A missing shared reporter or a non-positive axisRatio ends the call; otherwise value 50
        ' with axisRatio 2, for example, becomes dot 100 through CInt rounding.
        If progressReporter Is Nothing OrElse axisInfo.axisRatio <= 0 Then Exit Sub
        newReportedDot = CInt(value * axisInfo.axisRatio)

        percentCompleteDot = newReportedDot

        moduleTargetHelper.setTargetProgress(Nothing, percentCompleteDot)

    End Sub

#End Region

#Region "report progress"

    Public Sub ReportProgress(value As String) Implements IProgress(Of String).Report
        '-------------------------------------------------------------------------------------------------------------------
        'report any progress
        '-------------------------------------------------------------------------------------------------------------------
        If progressReporter Is Nothing OrElse value Is Nothing Then Exit Sub
        progressCount += 1
        If value = "" Then Return
    End Sub

#End Region

End Class
