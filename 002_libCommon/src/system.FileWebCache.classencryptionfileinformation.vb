' Describes how a cached file is stored: a compression mode, an encryption mode and a version
' string, all held in public fields.
Imports System.IO.Compression

Partial Public Class classEncryptionFileInfo
    'used fromcache only
    '--------------------------------------------------------------------------------------------------------------------------------------------

    Public Enum enumCompressionMode
        none
        zip
    End Enum

    Public Enum enumEncryptMode
        none
        vbi
    End Enum

    Public Shared myEncryptionKey As String = "ENCRYPTION_KEY_PLACEHOLDER"


#Region "properties"
    Public compressionMode As enumCompressionMode
    Public encryptMode As enumEncryptMode
    Public version As String
#End Region

#Region "string representation"
    ''' <summary>
    ''' Returns '' whatever the field values are, so debugging output shows nothing for this object.
    ''' </summary>
    Public Overrides Function toString() As String
        'converts the contents of this class to a readable string for debugging purposes
        '-------------------------------------------------------------------------------------------------------------------
        Return ""
    End Function

#End Region

End Class
