' Works out, for a culture's NumberFormatInfo, on which side of a number the currency or percent
' symbol and the negative sign go, by switching on the pattern indices .NET defines for each
' format. setSigns and getSignAlignment use the same case sets for the symbol side, and
' setNegativeSigns and getNegativeSignLocation share their sets for the minus or parentheses, so a
' change to one table has to be made in its partner too. getSign adds the culture's spacing
' between symbol and number. Each function uses the current culture when none is passed.
Imports System.Globalization
Imports C1.Win.C1InputPanel

Partial Public Module moduleSysGeneral

    ''' <summary>
    ''' Puts the currency or percent symbol into leftSign or rightSign, sets the other side to
    ''' Nothing, and returns the matching horizontal alignment; value types other than currency and
    ''' percent get '?' on both sides and left alignment.
    ''' </summary>
    Public Function setSigns(ByRef leftSign As String, ByRef rightSign As String, isNegative As Boolean, Optional _cultureInfo As CultureInfo = Nothing, Optional wsValueType As enumWsValueType = enumWsValueType.currency) As moduleSysEnums.enumAlignment
        If IsNothing(_cultureInfo) Then _cultureInfo = System.Globalization.CultureInfo.CurrentCulture()
        Select Case wsValueType
            Case enumWsValueType.currency
                If isNegative Then
                    ' The symbol comes before the number in patterns 0 '($n)', 1 '-$n', 2 '$-n', 3
                    ' '$n-', 9 '-$ n', 11 '$ n-', 12 '$ -n' and 14 '($ n)'; the other eight put it
                    ' after.
                    Select Case _cultureInfo.NumberFormat.CurrencyNegativePattern
                        Case 0, 1, 2, 3, 9, 11, 12, 14
                            leftSign = _cultureInfo.NumberFormat.CurrencySymbol
                            rightSign = Nothing
                            Return enumAlignment.HAlignLeft
                        Case Else
                            leftSign = Nothing
                            rightSign = _cultureInfo.NumberFormat.CurrencySymbol
                            Return enumAlignment.HAlignRight
                    End Select
                Else
                    ' Positive patterns 0 '$n' and 2 '$ n' lead with the symbol, while 1 'n$' and
                    ' 3 'n $' end with it.
                    Select Case _cultureInfo.NumberFormat.CurrencyPositivePattern
                        Case 0, 2
                            leftSign = _cultureInfo.NumberFormat.CurrencySymbol
                            rightSign = Nothing
                            Return enumAlignment.HAlignLeft
                        Case Else
                            leftSign = Nothing
                            rightSign = _cultureInfo.NumberFormat.CurrencySymbol
                            Return enumAlignment.HAlignRight
                    End Select
                End If

            Case enumWsValueType.percent
                If isNegative Then
                    ' The percent symbol comes first in 2 '-%n', 3 '%-n', 4 '%n-', 7 '-% n', 9 '%
                    ' n-' and 10 '% -n'.
                    Select Case _cultureInfo.NumberFormat.PercentNegativePattern
                        Case 2, 3, 4, 7, 9, 10
                            leftSign = _cultureInfo.NumberFormat.PercentSymbol
                            rightSign = Nothing
                            Return enumAlignment.HAlignLeft
                        Case Else
                            leftSign = Nothing
                            rightSign = _cultureInfo.NumberFormat.PercentSymbol
                            Return enumAlignment.HAlignRight
                    End Select
                Else
                    ' Positive percent patterns 2 '%n' and 3 '% n' lead with the symbol, while 0
                    ' 'n %' and 1 'n%' end with it.
                    Select Case _cultureInfo.NumberFormat.PercentPositivePattern
                        Case 2, 3
                            leftSign = _cultureInfo.NumberFormat.PercentSymbol
                            rightSign = Nothing
                            Return enumAlignment.HAlignLeft
                        Case Else
                            leftSign = Nothing
                            rightSign = _cultureInfo.NumberFormat.PercentSymbol
                            Return enumAlignment.HAlignRight
                    End Select
                End If

            Case Else
                leftSign = "?"
                rightSign = "?"
                Return enumAlignment.HAlignLeft
        End Select
    End Function

    ''' <summary>
    ''' Returns the symbol with the culture's spacing on the number side: ' $' when a space
    ''' separates a trailing symbol from the number, '$ ' when the symbol leads, and the bare symbol
    ''' when there is no space.
    ''' </summary>
    Public Function getSign(Optional _cultureInfo As CultureInfo = Nothing, Optional wsValueType As enumWsValueType = enumWsValueType.currency, Optional isNegative As Boolean = False) As String
        If IsNothing(_cultureInfo) Then _cultureInfo = System.Globalization.CultureInfo.CurrentCulture()
        Select Case wsValueType
            Case enumWsValueType.currency
                If isNegative Then
                    ' 8 '-n $', 10 'n $-', 13 'n- $' and 15 '(n $)' put a space before a trailing
                    ' symbol, while 9, 11, 12 and 14 put one after a leading symbol.
                    Select Case _cultureInfo.NumberFormat.CurrencyNegativePattern
                        Case 8,
                            10,
                            13,
                            15
                            Return " " + _cultureInfo.NumberFormat.CurrencySymbol
                        Case 9,
                            11,
                            12,
                            14
                            Return _cultureInfo.NumberFormat.CurrencySymbol + " "
                        Case Else
                            Return _cultureInfo.NumberFormat.CurrencySymbol
                    End Select
                Else
                    ' 0 and 1 have no space; 2 '$ n' has the space after the symbol and 3 'n $'
                    ' before it.
                    Select Case _cultureInfo.NumberFormat.CurrencyPositivePattern
                        Case 0,
                                1
                            Return _cultureInfo.NumberFormat.CurrencySymbol
                        Case 2
                            Return _cultureInfo.NumberFormat.CurrencySymbol + " "
                        Case Else
                            Return " " + _cultureInfo.NumberFormat.CurrencySymbol
                    End Select
                End If

            Case enumWsValueType.percent
                If isNegative Then
                    ' 0 '-n %', 8 'n %-' and 11 'n- %' get a leading space, while 7 '-% n', 9 '%
                    ' n-' and 10 '% -n' get a trailing one.
                    Select Case _cultureInfo.NumberFormat.PercentNegativePattern
                        Case 0,
                            8,
                            11
                            Return " " + _cultureInfo.NumberFormat.PercentSymbol
                        Case 7,
                            9,
                            10
                            Return _cultureInfo.NumberFormat.PercentSymbol + " "
                        Case Else
                            Return _cultureInfo.NumberFormat.PercentSymbol

                    End Select
                Else
                    ' 0 'n %' has a space before the symbol and 3 '% n' after it; 1 and 2 have
                    ' none.
                    Select Case _cultureInfo.NumberFormat.PercentPositivePattern
                        Case 0
                            Return " " + _cultureInfo.NumberFormat.PercentSymbol
                        Case 3
                            Return _cultureInfo.NumberFormat.PercentSymbol + " "
                        Case Else
                            Return _cultureInfo.NumberFormat.PercentSymbol
                    End Select
                End If

            Case Else
                Return 2
        End Select
    End Function


    ''' <summary>
    ''' Alignment half of setSigns: it uses the same case sets and returns only the symbol's side,
    ''' where left means the symbol comes before the number.
    ''' </summary>
    Public Function getSignAlignment(Optional _cultureInfo As CultureInfo = Nothing, Optional wsValueType As enumWsValueType = enumWsValueType.currency, Optional isNegative As Boolean = False) As moduleSysEnums.enumAlignment
        'sign alignment depends on location of sign in relation to number
        If IsNothing(_cultureInfo) Then _cultureInfo = System.Globalization.CultureInfo.CurrentCulture()
        Select Case wsValueType
            Case enumWsValueType.currency
                If isNegative Then
                    Select Case _cultureInfo.NumberFormat.CurrencyNegativePattern
                        Case 0, 1, 2, 3, 9, 11, 12, 14
                            Return enumAlignment.HAlignLeft
                        Case Else
                            Return enumAlignment.HAlignRight
                    End Select
                Else
                    Select Case _cultureInfo.NumberFormat.CurrencyPositivePattern
                        Case 0, 2
                            Return enumAlignment.HAlignLeft
                        Case Else
                            Return enumAlignment.HAlignRight
                    End Select
                End If

            Case enumWsValueType.percent
                If isNegative Then
                    Select Case _cultureInfo.NumberFormat.PercentNegativePattern
                        Case 2, 3, 4, 7, 9, 10
                            Return enumAlignment.HAlignLeft
                        Case Else
                            Return enumAlignment.HAlignRight
                    End Select
                Else
                    Select Case _cultureInfo.NumberFormat.PercentPositivePattern
                        Case 2, 3
                            Return enumAlignment.HAlignLeft
                        Case Else
                            Return enumAlignment.HAlignRight
                    End Select
                End If

            Case Else
                Return enumAlignment.HAlignLeft
        End Select
    End Function

    ''' <summary>
    ''' Writes the negative markers into the two ByRef strings and returns where they sit: '(' and
    ''' ')' for both, or '-' on one side and '' on the other. For types other than number, currency
    ''' and percent, the strings are left untouched and left is returned.
    ''' </summary>
    Public Function setNegativeSigns(ByRef leftNegativeSign As String, ByRef rightNegativeSign As String,
           Optional _cultureInfo As CultureInfo = Nothing,
           Optional wsValueType As enumWsValueType = enumWsValueType.currency) As enumNegativeSignLocation

        'Given a cultureinfo and a value type, provides the negativeSign settings

        'http://msdn.microsoft.com/en-us/library/system.globalization.numberformatinfo.currencypositivepattern%28v=VS.80%29.aspx

        If IsNothing(_cultureInfo) Then _cultureInfo = System.Globalization.CultureInfo.CurrentCulture()
        Select Case wsValueType

            Case enumWsValueType.number
                ' Number patterns: 0 '(n)' uses parentheses, 1 '-n' and 2 '- n' a leading minus,
                ' and 3 'n-' and 4 'n -' a trailing one.
                Select Case _cultureInfo.NumberFormat.NumberNegativePattern
                    Case 0
                        leftNegativeSign = "("
                        rightNegativeSign = ")"
                        Return enumNegativeSignLocation.both
                    Case 1,
                            2
                        leftNegativeSign = "-"
                        rightNegativeSign = ""
                        Return enumNegativeSignLocation.left
                    Case Else
                        leftNegativeSign = ""
                        rightNegativeSign = "-"
                        Return enumNegativeSignLocation.right
                End Select

            Case enumWsValueType.currency
                ' Parentheses are used for 0 '($n)', 4 '(n$)', 14 '($ n)' and 15 '(n $)'. A minus
                ' counts as left whenever it precedes the digits, even after the symbol as in 2
                ' '$-n' or 12 '$ -n'.
                Select Case _cultureInfo.NumberFormat.CurrencyNegativePattern
                    Case 0,
                    4,
                            14,
                            15
                        leftNegativeSign = "("
                        rightNegativeSign = ")"
                        Return enumNegativeSignLocation.both
                    Case 1,
                            2,
                            5,
                            8,
                            9,
                            12
                        leftNegativeSign = "-"
                        rightNegativeSign = ""
                        Return enumNegativeSignLocation.left
                    Case Else
                        leftNegativeSign = ""
                        rightNegativeSign = "-"
                        Return enumNegativeSignLocation.right
                End Select

            Case enumWsValueType.percent
                ' The minus precedes the digits in 0 '-n %', 1 '-n%', 2 '-%n', 3 '%-n', 7 '-% n'
                ' and 10 '% -n'; percent patterns have no parentheses form.
                Select Case _cultureInfo.NumberFormat.PercentNegativePattern
                    Case 0,
                            1,
                            2,
                            3,
                            7,
                            10
                        leftNegativeSign = "-"
                        rightNegativeSign = ""
                        Return enumNegativeSignLocation.left
                    Case Else
                        leftNegativeSign = ""
                        rightNegativeSign = "-"
                        Return enumNegativeSignLocation.right
                End Select

            Case Else
                Return enumNegativeSignLocation.left
        End Select
    End Function

    ''' <summary>
    ''' Location-only twin of setNegativeSigns with identical case sets; unknown value types give
    ''' left.
    ''' </summary>
    Public Function getNegativeSignLocation(
           Optional _cultureInfo As CultureInfo = Nothing,
           Optional wsValueType As enumWsValueType = enumWsValueType.currency) As enumNegativeSignLocation

        'Given a cultureinfo and a value type, provides the location of the negative sign

        'http://msdn.microsoft.com/en-us/library/system.globalization.numberformatinfo.currencypositivepattern%28v=VS.80%29.aspx

        If IsNothing(_cultureInfo) Then _cultureInfo = System.Globalization.CultureInfo.CurrentCulture()
        Select Case wsValueType

            Case enumWsValueType.number
                Select Case _cultureInfo.NumberFormat.NumberNegativePattern
                    Case 0
                        Return enumNegativeSignLocation.both
                    Case 1,
                            2
                        Return enumNegativeSignLocation.left
                    Case Else
                        Return enumNegativeSignLocation.right
                End Select

            Case enumWsValueType.currency
                Select Case _cultureInfo.NumberFormat.CurrencyNegativePattern
                    Case 0,
                    4,
                            14,
                            15
                        Return enumNegativeSignLocation.both
                    Case 1,
                            2,
                            5,
                            8,
                            9,
                            12
                        Return enumNegativeSignLocation.left
                    Case Else
                        Return enumNegativeSignLocation.right
                End Select

            Case enumWsValueType.percent
                Select Case _cultureInfo.NumberFormat.PercentNegativePattern
                    Case 0,
                            1,
                            2,
                            3,
                            7,
                            10
                        Return enumNegativeSignLocation.left
                    Case Else
                        Return enumNegativeSignLocation.right
                End Select

            Case Else
                Return enumNegativeSignLocation.left
        End Select
    End Function

End Module
