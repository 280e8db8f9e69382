Partial Public Module moduleSysErrors

#Region "verification behavior"
    Public Enum enumVerificationBehavior
        none 'used in special cases in which we test the valididity of a value
        returnEvent
        raiseError
        applyFilter 'used for user input fields in combination with inputMask to filter against input errors
        stopOnBadCondition
        displayEverything
        displayNothing
    End Enum

    ''' <summary>
    ''' IsDefined only accepts exactly declared values, so combined flag values are reported as
    ''' badCondition. enumType must be an enum type.
    ''' </summary>
    Public Function verifyEnumValue(val As Integer, enumType As Type) As enumVerifyCode
        'verifies that the integer value is within the range of the declared enumerator type
        If Not [Enum].IsDefined(enumType, val) Then
            Return enumVerifyCode.badCondition
        Else
            Return enumVerifyCode.acceptedValue
        End If
    End Function

    ''' <summary>
    ''' The code for a value the routine cannot accept.
    ''' </summary>
    Public Function verifyUnacceptableCondition() As enumVerifyCode
        Return enumVerifyCode.badCondition
    End Function

#End Region

#Region "raise error for raiseBugError, raiseUserError"

    ''' <summary>
    ''' Always throws a plain Exception with no message.
    ''' </summary>
    Sub raiseUnassignedBugCondition()
        Throw New Exception
    End Sub
#End Region

End Module

Public Module moduleSysErrorsEnums

End Module
