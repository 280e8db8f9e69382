Partial Public Module moduleSysErrors
    ''' <summary>
    ''' Length is measured after trimming, and both bounds are inclusive. For example " ab " with
    ''' limits 1 and 2 passes. Trim turns Nothing into "", so Nothing counts as length 0.
    ''' Out-of-range text throws, with the code's number as the message.
    ''' </summary>
    Public Function verifyStringTooShortOrTooLong(val As String, iMin As Integer, iMax As Integer, Optional flags As enumVerificationBehavior = enumVerificationBehavior.raiseError) As Boolean
        'returns value and length
        '-------------------------------------------------------------------------------------------------------------------
        'iDesiredLength =0 => they do not care what length it is
        ' if <0 error in dtd file
        '-------------------------------------------------------------------------------------------------------------------
        Dim strNewValue As String = Trim(val)
        If strNewValue.Length() < iMin Then
            Throw New Exception(enumVerifyCode.fieldLengthTooSmall)
        ElseIf strNewValue.Length() > iMax Then
            Throw New Exception(enumVerifyCode.fieldLengthTooBig)
        Else
            Return True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Throws for Nothing, for empty text and for whitespace-only text, checked in that order.
    ''' Otherwise returns True.
    ''' </summary>
    Public Function verifyStringNotBlank(val As String, Optional bWarningOnly As Boolean = False) As Boolean
        'tests for the most commonly wrong values - nothing, zero length and blank.
        'return accepted value, or some error code of the type enumVerifyCode
        '-------------------------------------------------------------------------------------------------------------------
        If IsNothing(val) Then
            Throw New Exception(verifyObjectNull(val, bWarningOnly))
        ElseIf val.Length() = 0 Then
            Throw New Exception(enumVerifyCode.zeroLength)
        ElseIf val.Trim().Length() = 0 Then
            Throw New Exception(enumVerifyCode.blankString)
        Else
            Return True
        End If
        Return True
    End Function
End Module
