' Describes an encrypted file and builds or parses its header. The header is a run of
' length-prefixed fields: fileInfoBuild writes each one as a four-byte BitConverter length
' followed by that many bytes, and getBytes reads one back. setFileHeader rewinds the stream and
' reads the fields in the order getFileHeader writes them. setAESSaltAndIV or setRSAKeyAndIV then
' continue from wherever the stream was left. The data carries no field names, so the write order
' and the read order must stay identical.
Imports System.IO

Public Class classEncryptionFileInfo
    Public zipArchive As System.IO.Compression.ZipArchive

    Public ReadOnly Property uri As System.Uri
        Get
            ' The trailing "/" is added before parsing; New Uri throws UriFormatException when
            ' fileName is empty or not an absolute path.
            Return New Uri((fileName + "/"))
        End Get
    End Property
    Public fileName As String
    Public fileType As enumFileType
    Public productName As String
    Public productVersion As String
    Public content As Integer
    Public encryptionType As module_sys_Encryption.enumEncryptionType
    Public useInternalPassword As Boolean
    Public rsaKeyContainerName As String = ""
    Public key() As Byte
    Public IV() As Byte
    Public salt() As Byte

    Public Sub New()
        setDefault()
    End Sub
    Public Sub setDefault()
        fileName = ""
        fileType = enumFileType.zip
        productName = Application.ProductName
        productVersion = Application.ProductVersion
        content = 32768
        encryptionType = module_sys_Encryption.enumEncryptionType.none
        useInternalPassword = False
        ' The file does not name its key container; save always uses the application's.
        rsaKeyContainerName = module_sys_Encryption.applicationKeyContainerName
    End Sub
    Public Function getFileHeader() As Byte()
        Dim data As Byte() = Nothing

        ' The header records the running application's name and version and
        ' module_sys_Encryption.fileContent, not this object's productName, productVersion or
        ' content; only encryptionType comes from the instance.
        fileInfoBuild(data, System.Text.Encoding.UTF8.GetBytes(Application.ProductName()))
        fileInfoBuild(data, System.Text.Encoding.UTF8.GetBytes(Application.ProductVersion))
        fileInfoBuild(data, System.BitConverter.GetBytes(CInt(module_sys_Encryption.fileContent)))
        fileInfoBuild(data, System.BitConverter.GetBytes(CInt(encryptionType)))
        Return data
    End Function
    Public Function setFileHeader(msFile As MemoryStream) As Object
        msFile.Position = 0
        productName = New String(System.Text.Encoding.UTF8.GetChars(getBytes(msFile)))
        productVersion = New String(System.Text.Encoding.UTF8.GetChars(getBytes(msFile)))
        content = BitConverter.ToInt32(getBytes(msFile), 0)
        encryptionType = CType(BitConverter.ToInt32(getBytes(msFile), 0), module_sys_Encryption.enumEncryptionType)
        Return Nothing
    End Function
    Public Sub setAESSaltAndIV(msFile As MemoryStream)
        salt = getBytes(msFile)
        IV = getBytes(msFile)
    End Sub
    Public Sub setRSAKeyAndIV(msFile As MemoryStream)
        key = getBytes(msFile)
        IV = getBytes(msFile)
    End Sub
    ''' <summary>
    ''' Example: header Nothing, setting of 3 bytes gives a 7-byte header with the length at index 0
    ''' and the data at 4. A following 2-byte setting grows it to 13 bytes with the length at 7 and
    ''' the data at 11. An empty setting still appends its 4 length bytes.
    ''' </summary>
    Public Sub fileInfoBuild(ByRef header() As Byte, setting() As Byte)
        Dim lenght = System.BitConverter.GetBytes(setting.Count)
        If header Is Nothing Then
            ReDim header(lenght.Count + setting.Count - 1)
        Else
            ReDim Preserve header(header.Count + lenght.Count + setting.Count - 1)
        End If
        lenght.CopyTo(header, header.Count - (lenght.Count + setting.Count))
        setting.CopyTo(header, (header.Count - (setting.Count)))
    End Sub
    ''' <summary>
    ''' A negative length, or one past the bytes left in the stream, raises InvalidDataException, so
    ''' the payload read always fits. A length of 0 returns an empty array.
    ''' </summary>
    Private Function getBytes(ms As MemoryStream) As Byte()
        Dim buffer() As Byte = New Byte(3) {}
        If ms.Read(buffer, 0, 4) <> 4 Then
            Throw New InvalidDataException("Unexpected end of file header.")
        End If
        Dim iLen As Integer = BitConverter.ToInt32(buffer, 0)
        If iLen < 0 OrElse iLen > ms.Length - ms.Position Then
            Throw New InvalidDataException("Invalid length in file header.")
        End If
        ReDim buffer(iLen - 1)
        ms.Read(buffer, 0, iLen)
        Return buffer
    End Function
    ''' <summary>
    ''' Only these six fields are copied. The key material, zipArchive and useInternalPassword keep
    ''' the values the new instance gets from setDefault, or stay Nothing.
    ''' </summary>
    Public Function deepClone() As classEncryptionFileInfo
        Dim targetProgInfo As classEncryptionFileInfo = New classEncryptionFileInfo
        With targetProgInfo
            .fileName = fileName
            .fileType = fileType
            .productName = productName
            .productVersion = productVersion
            .content = content
            .encryptionType = encryptionType
        End With
        Return targetProgInfo
    End Function
End Class
