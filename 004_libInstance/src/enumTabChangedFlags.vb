''' <summary>
''' Bit flags for currency and sign affixes and absolute value; each base member is a distinct power
''' of two, so fonts, parens and all are unions.
''' </summary>
Public Enum enumTabChangedFlags
    none = 0
    currencySignPrefix = 1
    positiveSignPrefix = 2
    negativeSignPrefix = 4
    absoluteValue = 8
    negativeSignSuffix = 16
    positiveSignSuffix = 32
    currencySignSuffix = 64
    fonts = currencySignPrefix + negativeSignPrefix + negativeSignSuffix
    parens = negativeSignPrefix + negativeSignSuffix
    all = currencySignPrefix + positiveSignPrefix + negativeSignPrefix + absoluteValue + negativeSignSuffix + positiveSignSuffix + currencySignSuffix
End Enum
