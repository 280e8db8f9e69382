Imports System.ComponentModel.DataAnnotations

Partial Public Module moduleSysErrors

#Region "routines to test the value of a param"

    ''' <summary>
    ''' For Nothing, returns whatever verifyUnacceptableCondition gives; otherwise acceptedValue.
    ''' </summary>
    Public Function verifyObjectNull(value As Object, Optional bWarningOnly As Boolean = False) As enumVerifyCode
        'tests for the most commonly wrong values - nothing.
        'return accepted value, or some error code of the type enumVerifyCode
        '-------------------------------------------------------------------------------------------------------------------
        If IsNothing(value) Then Return verifyUnacceptableCondition()
        Return enumVerifyCode.acceptedValue
    End Function
#End Region

End Module
