''' <summary>
''' Holds one analysis item's type, id, period index and label; areDifferent counts two items as the
''' same when both are Nothing or their type and id match, whatever their period index and label.
''' </summary>
Public Class classArgAnalysisItem
  Public Property type As String
  Public Property id As String
  Public Property periodIndex As Integer
  Public Property label As String

  Public Sub New(newType As String, newId As String, newPeriodIndex As Integer, newlabel As String)
    type = newType
    id = newId
    periodIndex = newPeriodIndex
    label = newlabel
  End Sub

  Public Shared Function areDifferent(x As classArgAnalysisItem, y As classArgAnalysisItem) As Boolean
    If x Is Nothing Then
      Return (Not y Is Nothing)
    ElseIf y Is Nothing Then
      Return True
    Else
      Return ((x.type <> y.type) OrElse (x.id <> y.id))
    End If
  End Function
End Class
