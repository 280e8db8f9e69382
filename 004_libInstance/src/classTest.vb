''' <summary>
''' Holds five form-style values that the constructor sets together; ToString renders them as one
''' labelled line, and every property stays publicly settable afterwards.
''' </summary>
Public Class classTest

    Public Property textBoxValue As String
    Public Property numericBoxValue As Decimal
    Public Property comboBoxValue As String
    Public Property radioButtonValue As Integer
    Public Property datePickerValue As Date

    ''' <summary>
    ''' Each parameter shadows its same-named property, so Me is what routes each argument into the
    ''' property.
    ''' </summary>
    Public Sub New(textBoxValue As String, numericBoxValue As Decimal, comboBoxValue As String, radioButtonValue As Integer, datePickerValue As Date)
        Me.textBoxValue = textBoxValue
        Me.numericBoxValue = numericBoxValue
        Me.comboBoxValue = comboBoxValue
        Me.radioButtonValue = radioButtonValue
        Me.datePickerValue = datePickerValue
    End Sub

    Public Overrides Function ToString() As String
        ' The decimal and date use current-culture formatting, and a Nothing string prints as
        ' empty text.
        Return String.Format("textBoxValue:{0} numericBoxValue:{1} comboBoxValue:{2} radioButtonValue:{3}, datePickerValue:{4}", textBoxValue, numericBoxValue, comboBoxValue, radioButtonValue, datePickerValue)
    End Function

End Class
