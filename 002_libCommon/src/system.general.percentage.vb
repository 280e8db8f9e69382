Public Enum enumNumericSize

    number
    fullNumber 'a line/box with a percentage value
    halfNumber 'a line/box with less than 1 in front such as in .21
End Enum
