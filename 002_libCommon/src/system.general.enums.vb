Partial Public Module moduleSysEnums

End Module

Partial Public Module moduleSysEnums

    Public Enum enumAlignment As Integer
        'these bits have been picked as they match the VB6 settings
        HAlignLeft = &H0
        ''' <summary>
        ''' Horizontal values sit in the low bits and vertical values start at &amp;H40, so one of
        ''' each can be combined with Or. Left and top are 0.
        ''' </summary>
        HAlignCenter = &H1
        HAlignRight = &H2
        VAlignTop = &H0
        VAlignMiddle = &H40
        VAlignBottom = &H80

        HAlign = &H3F
        VAlign = &H3C0
        whereami = &H3F
    End Enum



#Region "scalar value property"
    Public Enum enumScalarValueSymbolPosition
        none
        left
        right
    End Enum

#End Region

End Module
