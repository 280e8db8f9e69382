Partial Public Module moduleSysErrorsEnums
    ''' <summary>
    ''' Codes returned by the verify routines. acceptedValue means the value passed.
    ''' </summary>
    Public Enum enumVerifyCode
        acceptedValue = 0

        badDataFormat = -2
        fieldLengthTooSmall
        fieldLengthTooBig = 6
        zeroLength = 1
        nothingLength
        blankString 'yes this is an error or a warning depending ion if the value in the value is OK or invalid

        badCondition

        unassignedBugCondition 'using this value indicates that a bug exists because the routine has encountered a value for which it has not been trained to accept or has not been told how to respond.
    End Enum
End Module
