''' <summary>
''' A Boolean that can also be left open. default means "take the value from elsewhere" (for
''' example the base font), neither, undefined and unknown mean no value was given.
''' </summary>
Public Class superState

    ''' <summary>
    ''' false is 0 and true is 1, so "0" and "1" parse like "false" and "true".
    ''' </summary>
    Public Enum enumSuperState
        [false] = 0
        [true] = 1
        [default] = 2
        neither = 3
        undefined = 4
        unknown = 5
    End Enum

    Public Property state As enumSuperState

    Sub New(ByVal state As enumSuperState)
        Me.state = state
    End Sub

    ''' <summary>
    ''' Reads a state name (any case, surrounding blanks ignored) or its number. On failure state
    ''' gets defaultValue and the result is False.
    ''' </summary>
    Public Shared Function tryParse(ByRef state As enumSuperState, ByVal s As String, ByVal defaultValue As enumSuperState) As Boolean
        Dim result As enumSuperState
        If Not String.IsNullOrEmpty(s) AndAlso [Enum].TryParse(s.Trim, True, result) AndAlso [Enum].IsDefined(GetType(enumSuperState), result) Then
            state = result
            Return True
        End If
        state = defaultValue
        Return False
    End Function

    ''' <summary>
    ''' As the enum overload, but always gives a new superState object.
    ''' </summary>
    Public Shared Function tryParse(ByRef state As superState, ByVal s As String, ByVal defaultValue As enumSuperState) As Boolean
        Dim result As enumSuperState
        tryParse = tryParse(result, s, defaultValue)
        state = New superState(result)
    End Function

    ''' <summary>
    ''' Sets state from the text s; text that does not parse sets defaultValue.
    ''' </summary>
    Public Shared Function trySet(ByRef state As superState, ByVal s As String, ByVal defaultValue As enumSuperState) As Boolean
        Return tryParse(state, s, defaultValue)
    End Function

    ''' <summary>
    ''' The enum name ("true", "default" ...). With forceTrueFalse only "true" or "false" is
    ''' written, every state other than true giving "false".
    ''' </summary>
    Public Shared Function getXmlAttributeValue(ByVal value As enumSuperState, ByVal forceTrueFalse As Boolean) As String
        If forceTrueFalse Then Return If(value = enumSuperState.true, "true", "false")
        Return value.ToString
    End Function

    ''' <summary>
    ''' true and false answer for themselves, default gives defaultValue and the open states give
    ''' openValue.
    ''' </summary>
    Public Function isTrue(ByVal defaultValue As Boolean, Optional ByVal openValue As Boolean = False) As Boolean
        Select Case state
            Case enumSuperState.true
                Return True
            Case enumSuperState.false
                Return False
            Case enumSuperState.default
                Return defaultValue
            Case Else
                Return openValue
        End Select
    End Function

    ''' <summary>
    ''' Appends "name=state" to the comma separated list s, unless the state equals
    ''' defaultValue.
    ''' </summary>
    Public Sub setAttributeItem(ByRef s As String, ByVal name As String, ByVal defaultValue As enumSuperState)
        If state <> defaultValue Then
            s = stringAdd(s, name & "=" & getXmlAttributeValue(state, False), ",")
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return state.ToString
    End Function

End Class
