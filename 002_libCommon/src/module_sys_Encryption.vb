' Manages the user's self-signed certificates and RSA key containers, and reads and writes the
' application's document files. A document is an in-memory zip archive held in the shared
' encryptionFileInfo. save copies that archive to a fresh zip and passes it through encryptToFile
' and encryptToStream. fileOpen and webOpen build a clone, and decryptFromFile and
' decryptFromStream fill it, asking for a password when needed; encryptionFileInfo is replaced
' only after the load succeeds. A .zip file is stored as is. Any other file is a header followed
' by a body that is plain, AES-encrypted, RSA-wrapped, or AES inside RSA. Certificates live in a
' CurrentUser store named from keyFriendlyName, where friendly names ending in "(internal)" or
' "(external)" tell the two kinds apart.
Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Compression

Public Module module_sys_Encryption
    ''' <summary>
    ''' Key container holding the RSA key pair behind the application certificates. It is also used
    ''' to unwrap efi.key in both AES routines, and save writes it into efi.rsaKeyContainerName.
    ''' </summary>
    Public Const applicationKeyContainerName = "JalnoVex.com 3072 Key"
    Public Const keyFriendlyName = "JalnoVex Contractor"
    ''' <summary>
    ''' Container and friendly name used only by createDemoRelationshipCertificate.
    ''' </summary>
    Public Const DemoRelationshipContainerName = "DemoRelationship.com 3072 Key"
    Public Const DemoRelationshipKeyFriendlyName = "Demo Relationship"

    ''' <summary>
    ''' RSAkeyLength is used when creating certificates and when opening a key container. AESkeySize
    ''' applies only to the random per-file key in encryptStreamRSA; encryptStreamAES takes its key
    ''' size from the unwrapped key.
    ''' </summary>
    Public Const RSAkeyLength As Integer = 3072
    Public Const AESkeySize As Integer = 128

    Public defaultSalt As Byte()

    Private Declare Sub ZeroMemory Lib "kernel32.dll" Alias "RtlZeroMemory" (ByVal Destination As String, ByVal Length As Integer)

    Public fileContent As enumFileType = enumFileType.Contractor

    Public Enum KeyType
        Exchange = 1
        Signature = 2
    End Enum

    ''' <summary>
    ''' Bit values, so AES Or RSA is 6, meaning AES data wrapped in an RSA layer. none is 1, not 0,
    ''' so it is its own value. encryptToStream and decryptFromStream select on the exact values 1,
    ''' 2, 4 and 6.
    ''' </summary>
    Public Enum enumEncryptionType
        none = 1
        AES = 2
        RSA = 4
        ''' <summary>
        ''' Protected by the internal certificate only, which is the RSA layer.
        ''' </summary>
        internalProtectedCertificate = RSA
    End Enum

    ''' <summary>
    ''' Creates an internal certificate and writes it straight to the store, unlike
    ''' addCertificateToBindingSource, which defers the write.
    ''' </summary>
    Public Function addInternalCertificate()
        saveCertificateInStore(createCertificate(True))
    End Function

    ''' <summary>
    ''' Bit 1 of flags marks the certificate as not yet in the store.
    ''' saveCertificatesFromBindingSource later stores only items with that bit set and clears it.
    ''' The return value is the index given by BindingSource.Add.
    ''' </summary>
    Public Function addCertificateToBindingSource(bs As BindingSource, internal As Boolean) As Integer
        Dim x509 As X509Certificate2 = createCertificate(internal)
        Dim x509Info As New classCertificateInfo

        x509Info.load(x509)
        x509Info.flags = x509Info.flags Or 1

        addCertificateToBindingSource = bs.Add(x509Info)
    End Function

    Public Sub saveCertificatesFromBindingSource(bs As BindingSource)
        Dim x509s As New X509Certificate2Collection
        Dim x509Info As classCertificateInfo

        ' Each item in the binding source is read as classCertificateInfo, so the list must hold
        ' only that type. Clearing the bit means a repeated call writes nothing again.
        For Each x509Info In bs
            If (x509Info.flags And 1) <> 0 Then
                x509s.Add(x509Info.x509)
                x509Info.flags = x509Info.flags And Not 1
            End If
        Next

        ' The store is opened for writing only when at least one certificate was flagged.
        If x509s.Count > 0 Then
            saveCertificatesInStore(x509s)
        End If
    End Sub

    Public Function getCertificateList(internal As Boolean) As List(Of classCertificateInfo)
        ' Must match the friendly name format written by createCertificate exactly, for example
        ' keyFriendlyName followed by " (internal)".
        Dim certificateKind As String = keyFriendlyName & " (" & IIf(internal, "internal", "external") & ")"
        Dim certificateList As New List(Of classCertificateInfo)
        Dim certificate As X509Certificate2
        Dim storeName As String = keyFriendlyName & " certificate store"
        Dim certInfo As classCertificateInfo

        ' Every store method in this module uses the same custom store name under CurrentUser, so
        ' certificates written here are found only by these methods.
        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            For Each certificate In store.Certificates
                If getFriendlyName(certificate) = certificateKind Then
                    certInfo = New classCertificateInfo
                    certInfo.load(certificate)
                    certificateList.Add(certInfo)
                End If
            Next
            store.Close()
        End Using

        getCertificateList = certificateList
    End Function

    Public Function getCertificateFromSerialNumber(serialNumber As String) As X509Certificate2
        Dim certificate As X509Certificate2 = Nothing
        Dim certificates As X509Certificate2Collection
        Dim storeName As String = keyFriendlyName & " certificate store"

        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)
            ' With validOnly set to True, Find returns only certificates the platform judges
            ' valid. A serial number present in the store can therefore still produce Nothing.
            certificates = store.Certificates.Find(X509FindType.FindBySerialNumber, serialNumber, True)

            If certificates.Count > 0 Then
                certificate = certificates(0)
            End If
        End Using

        getCertificateFromSerialNumber = certificate
    End Function

    Public Function saveCertificateInStore(x509 As X509Certificate2)
        Dim storeName As String = keyFriendlyName & " certificate store"

        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Add(x509)
            store.Close()
        End Using
    End Function

    Public Function saveCertificatesInStore(x509s As X509Certificate2Collection)
        Dim storeName As String = keyFriendlyName & " certificate store"

        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.AddRange(x509s)
            store.Close()
        End Using
    End Function

    ''' <summary>
    ''' Returns the first certificate whose friendly name marks it as internal, or Nothing. save
    ''' passes the result to encryptToFile for the RSA layer.
    ''' </summary>
    Public Function getInternalCertificate() As X509Certificate2
        Dim certificate As X509Certificate2 = Nothing
        Dim internalCertificate As X509Certificate2 = Nothing
        Dim storeName As String = keyFriendlyName & " certificate store"

        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)

            For Each certificate In store.Certificates
                If getFriendlyName(certificate) = keyFriendlyName & " (internal)" Then
                    internalCertificate = certificate
                    Exit For
                End If
            Next
        End Using

        getInternalCertificate = internalCertificate
    End Function

    ''' <summary>
    ''' The base name comes from the caller, so this can also test other friendly names, such as the
    ''' demo relationship one. It still searches only the store named from keyFriendlyName.
    ''' </summary>
    Public Function internalCertificateInstalled(myKeyFriendlyName) As Boolean
        Dim certificateInstalled As Boolean = False
        Dim storeName As String = keyFriendlyName & " certificate store"

        Using store As X509Store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)

            For Each x In store.Certificates
                If getFriendlyName(x) = myKeyFriendlyName & " (internal)" Then
                    certificateInstalled = True
                    Exit For
                End If
            Next
        End Using

        internalCertificateInstalled = certificateInstalled
    End Function

    ''' <summary>
    ''' Builds a distinguished name with a time-based SERIALNUMBER and a trailing CN of "UserHash"
    ''' plus the 32-hex MD5 of the user name. The certificate is then created through a CryptContext
    ''' opened on applicationKeyContainerName.
    ''' </summary>
    Public Function createCertificate(internal As Boolean) As X509Certificate2
        Dim cp As New SelfSignedCertProperties
        Dim x509 As X509Certificate2
        Dim indicator As String
        Dim certName As String

        ' The format has no seconds, and FFFF writes the fraction of the second without trailing
        ' zeros. A fraction of .3400 adds "34", and an exact second adds nothing.
        indicator = Now.ToString("yyyyMMddHHmmFFFF")

        cp.IsPrivateKeyExportable = True

        certName = "CN=Self signed CA; OU=JalnoVex Contractor; O=JalnoVex Inc.; C=US; SERIALNUMBER=" + indicator + ";CN=UserHash"
        Dim nm As String = My.User.Name
        ' Md5FromString throws on an empty string, so the environment user name is used when
        ' My.User.Name is empty.
        If String.IsNullOrEmpty(nm) Then
            nm = Environment.UserName
        End If
        certName += Md5FromString(nm)
        ' Windows takes ';' and ',' alike as separators, Mono only ','.
        cp.distinguishedName = New X500DistinguishedName(certName.Replace(";", ","))

        cp.KeyBitLength = RSAkeyLength

        Using c As New CryptContext
            c.ContainerName = applicationKeyContainerName
            c.Open()

            x509 = c.CreateSelfSignedCertificate(cp)

            ' Set inside the Using block so the name is attached before the context is disposed.
            ' Outside Windows this appends a line to the friendly names file.
            setFriendlyName(x509, keyFriendlyName & " (" & IIf(internal, "internal", "external") & ")")
        End Using

        createCertificate = x509
    End Function

    ''' <summary>
    ''' Same steps as createCertificate, but uses the demo relationship container and friendly name.
    ''' </summary>
    Public Function createDemoRelationshipCertificate(internal As Boolean) As X509Certificate2
        Dim cp As New SelfSignedCertProperties
        Dim x509 As X509Certificate2
        Dim indicator As String
        Dim certName As String

        indicator = Now.ToString("yyyyMMddHHmmFFFF")

        cp.IsPrivateKeyExportable = True

        certName = "CN=Self signed CA; OU=JalnoVex Realtionship; O=JalnoVex Inc.; C=US; SERIALNUMBER=" + indicator + ";CN=UserHash"
        ' Md5FromString throws on an empty name, hence the same fallback as in createCertificate.
        certName += Md5FromString(If(String.IsNullOrEmpty(My.User.Name), Environment.UserName, My.User.Name))
        cp.distinguishedName = New X500DistinguishedName(certName.Replace(";", ","))

        cp.KeyBitLength = RSAkeyLength

        Using c As New CryptContext
            c.ContainerName = DemoRelationshipContainerName
            c.Open()

            x509 = c.CreateSelfSignedCertificate(cp)

            setFriendlyName(x509, DemoRelationshipKeyFriendlyName & " (" & IIf(internal, "internal", "external") & ")")
        End Using

        createDemoRelationshipCertificate = x509
    End Function

    ''' <summary>
    ''' Outside Windows a certificate's FriendlyName cannot be set and the certificate stores keep
    ''' none, so there the friendly names are kept by thumbprint in a file, one "thumbprint TAB name"
    ''' a line.
    ''' </summary>
    Private ReadOnly Property friendlyNamesFile As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), keyFriendlyName & " certificate store.friendlyNames")
        End Get
    End Property

    Friend Function getFriendlyName(x509 As X509Certificate2) As String
        ' Outside Windows the first line whose thumbprint matches wins. A missing file or no match
        ' returns "", which never equals an "(internal)" or "(external)" name, so such
        ' certificates are skipped by the lookups above.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return x509.FriendlyName
        If Not File.Exists(friendlyNamesFile) Then Return ""
        For Each line As String In File.ReadAllLines(friendlyNamesFile)
            Dim parts() As String = line.Split(vbTab)
            If parts(0) = x509.Thumbprint Then Return parts(1)
        Next
        Return ""
    End Function

    Friend Sub setFriendlyName(x509 As X509Certificate2, name As String)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            x509.FriendlyName = name
        Else
            ' AppendAllText creates the file when it is missing. Naming the same certificate again
            ' adds a second line, and getFriendlyName still returns the earlier one.
            File.AppendAllText(friendlyNamesFile, x509.Thumbprint & vbTab & name & vbNewLine)
        End If
    End Sub

    ''' <summary>
    ''' The CspParameters name only the container. Without CspProviderFlags.UseExistingKey, a
    ''' missing container is created with a fresh key pair of the given length. A wrong name
    ''' therefore gives a key that cannot decrypt earlier data, rather than an error here.
    ''' </summary>
    Public Function getRSACryptoServiceProvider(RSAkeyContainerName As String, RSAkeyLength As Integer) As RSACryptoServiceProvider
        Dim cspParams As New System.Security.Cryptography.CspParameters

        cspParams.KeyContainerName = RSAkeyContainerName

        getRSACryptoServiceProvider = New System.Security.Cryptography.RSACryptoServiceProvider(RSAkeyLength, cspParams)
    End Function

    ''' <summary>
    ''' Hashes the bytes from Encoding.Default, the system code page, so a name with non-ASCII
    ''' characters can hash differently on machines with different defaults. The result is always 32
    ''' lowercase hex characters; Nothing or "" throws ArgumentNullException.
    ''' </summary>
    Public Function Md5FromString(Source As String) As String
        Dim sBuilder As New StringBuilder

        If String.IsNullOrEmpty(Source) Then
            Throw New ArgumentNullException
        End If

        ' Convert the string to an array of bytes'
        Dim MyData As Byte() = System.Text.Encoding.Default.GetBytes(Source)

        ' Instantiate an MD5 object
        Dim md5Object As System.Security.Cryptography.MD5 = MD5.Create

        ' Save the MD5 hash in MyData
        MyData = md5Object.ComputeHash(MyData)

        ' Loop through each hashbyte
        For i As Integer = 0 To MyData.Length - 1

            ' Append the byte to the StringBuilder
            sBuilder.Append(MyData(i).ToString("x2"))
        Next

        ' Convert the StringBuilder to a String and return it
        Md5FromString = sBuilder.ToString
    End Function

    Public Sub listCerts(store As X509Store)
        Dim certificate As X509Certificate2
        Dim extension As X509Extension

        For Each certificate In store.Certificates
            For Each extension In certificate.Extensions
                If extension.GetType Is GetType(X509SubjectKeyIdentifierExtension) Then
                    extension.Format(False)
                End If
            Next
        Next certificate
    End Sub

    Public Sub checkBannedPassword()
        Dim bannedPasswords() As String =
            {
                "swimming", "superman", "whatever", "dolphins", "trustno1", "access14", "mountain", "einstein", "redwings", "jennifer",
                "iloveyou", "cocacola", "baseball", "steelers", "firebird", "starwars", "sunshine", "samantha", "11111111",
                "xxxxxxxx", "computer", "bigdaddy", "startrek", "victoria", "password", "password1", "internet", "mercedes", "princess",
                "butthead", "srinivas", "redskins", "midnight", "nicholas", "hardcore", "rush2112", "corvette", "scorpion", "football",
                "michelle", "mistress", "maverick", "qwertyui", "12345678", "danielle", "marlboro", "ninja", "111111", "letmein",
                "123456", "iloveyou ", "trustno1", "master", "123123", "abc", "welcome", "ashley", "jesus", "password"
            }
    End Sub

    ''' <summary>
    ''' Bit 2 of the level selects RSA and bit 1 adds AES. So 3 gives 6 (AES Or RSA), 1 gives 2, 2
    ''' gives 4, and 0 gives none (1). A nonzero level with neither low bit set, such as 4, returns
    ''' 0, which matches no member.
    ''' </summary>
    Public Function securityLevelToEncryptionType(securityLevel As Integer) As Integer
        Dim encryptionType As Integer = 0

        If securityLevel = 0 Then
            securityLevelToEncryptionType = module_sys_Encryption.enumEncryptionType.none
        Else
            If (securityLevel And 2) <> 0 Then
                encryptionType = module_sys_Encryption.enumEncryptionType.RSA
            End If

            If (securityLevel And 1) <> 0 Then
                encryptionType = encryptionType Or module_sys_Encryption.enumEncryptionType.AES
            End If

            securityLevelToEncryptionType = encryptionType
        End If
    End Function

    ''' <summary>
    ''' Overwrites the array in place, so the caller's reference sees the zeros. encryptStreamAES
    ''' uses it to clear the unwrapped key.
    ''' </summary>
    Public Sub zeroBytes(ByRef target() As Byte)
        Dim iX As Integer

        For iX = 0 To target.Length - 1
            target(iX) = 0
        Next
    End Sub

    ''' <summary>
    ''' The whole output is built in memory first. FileMode.Create then truncates any existing file,
    ''' so the file on disk is touched only after encryption has finished.
    ''' </summary>
    Public Sub encryptToFile(ByRef msArchive As MemoryStream, efi As classEncryptionFileInfo, x509 As X509Certificate2)
        Dim msBitBucket As MemoryStream = encryptToStream(msArchive, efi, x509)

        Using fs As New FileStream(efi.fileName, FileMode.Create)
            msBitBucket.Position = 0
            msBitBucket.CopyTo(fs)
        End Using
    End Sub

    ''' <summary>
    ''' A .zip is read straight from the file, with leaveOpen set so the archive keeps using fs.
    ''' Every other type goes through decryptFromStream, which reopens the file itself.
    ''' </summary>
    Public Function decryptFromFile(efi As classEncryptionFileInfo) As ZipArchive
        Dim zipArchive As ZipArchive
        Dim fs As New FileStream(efi.fileName, FileMode.Open, FileAccess.Read)
        Dim decryptedStream As MemoryStream

        If (efi.fileType And enumFileType.zip) <> 0 Then
            zipArchive = New ZipArchive(fs, ZipArchiveMode.Read, True)
        Else
            decryptedStream = decryptFromStream(efi)
            ' Nothing when the password was cancelled.
            zipArchive = If(decryptedStream Is Nothing, Nothing, New ZipArchive(decryptedStream, ZipArchiveMode.Read, True))
        End If

        decryptFromFile = zipArchive
    End Function

    ''' <summary>
    ''' Zip types are copied unchanged with no header. Otherwise the header comes first, then the
    ''' body. An AES body is [4-byte salt length][salt][4-byte IV length][IV][ciphertext]. An RSA
    ''' body is [4-byte wrapped-key length][wrapped key][4-byte IV length][IV][ciphertext].
    ''' </summary>
    Public Function encryptToStream(ByRef msArchive As MemoryStream, efi As classEncryptionFileInfo, x509 As X509Certificate2) As MemoryStream
        Dim msFile As New MemoryStream

        Using encryption As New classEncryption
            ' Rewound because the caller has just written the archive, which leaves Position at
            ' the end.
            msArchive.Position = 0

            If (efi.fileType And enumFileType.zip) <> 0 Then
                msArchive.CopyTo(msFile)
                encryptToStream = msFile
                Exit Function
            End If

            ' it is not a zip file so the archive is created here (.pzc or encrypted .pzc).

            Dim fileHeader As Byte() = efi.getFileHeader

            msFile.Write(fileHeader, 0, fileHeader.Length)

            ' Only the four exact values write a body; any other encryptionType leaves just the
            ' header.
            Select Case efi.encryptionType
                Case enumEncryptionType.none
                    ' no encryption, encryption type is none
                    msArchive.CopyTo(msFile)
                Case enumEncryptionType.RSA
                    encryptStreamRSA(msArchive, x509, msFile)
                Case enumEncryptionType.AES
                    encryptStreamAES(msArchive, efi.key, efi.salt, msFile)
                ' AES runs first and its whole output, including salt and IV, becomes the RSA
                ' plaintext. decryptFromStream removes the RSA layer first and then the AES layer.
                Case enumEncryptionType.AES Or enumEncryptionType.RSA
                    Dim msTemp As New MemoryStream

                    encryptStreamAES(msArchive, efi.key, efi.salt, msTemp)
                    msTemp.Position = 0
                    encryptStreamRSA(msTemp, x509, msFile)
            End Select
        End Using
        encryptToStream = msFile
    End Function

    ''' <summary>
    ''' Reads the file from the start on each attempt, and msPT is emptied before each retry.
    ''' Returns Nothing when the password dialog is cancelled or Cancel is chosen after an error;
    ''' otherwise returns the decrypted zip bytes.
    ''' </summary>
    Public Function decryptFromStream(efi As classEncryptionFileInfo) As MemoryStream
        Dim msPT As New MemoryStream
        Dim retry As Boolean = True

        While retry
            retry = False

            ' start with a blank memory stream each try.
            msPT.SetLength(0)

            Try
                Using fs As New FileStream(efi.fileName, FileMode.Open, FileAccess.Read)
                    Dim msBody As New MemoryStream

                    ' file pointer is not at start of stream so rewind the stream.

                    fs.Position = 0
                    fs.CopyTo(msBody)

                    ' extract the fileheader and store the fileType, encryptionType and IV (initialization vector), salt and key.

                    efi.setFileHeader(msBody)

                    Select Case efi.encryptionType
                        Case enumEncryptionType.none
                            msBody.CopyTo(msPT)
                        Case enumEncryptionType.RSA
                            efi.setRSAKeyAndIV(msBody)
                            Dim msTemp As New MemoryStream
                            msBody.CopyTo(msTemp)
                            decryptStreamRSA(msTemp, efi.rsaKeyContainerName, efi.key, efi.IV, msPT)
                        Case enumEncryptionType.AES
                            efi.setAESSaltAndIV(msBody)
                            Dim msTemp As New MemoryStream

                            msBody.CopyTo(msTemp)
                            ' decryptStreamAES runs with efi.key as it stands after this dialog
                            ' closes.
                            Dim formPassword As New formPasswordOpenFile With {.encryptionFileInfo = efi}

                            formPassword.ShowDialog()
                            If formPassword.cancelled Then
                                decryptFromStream = Nothing
                                Exit Function
                            End If
                            ' decryptStreamAES rewinds its input itself, so msTemp needs no
                            ' Position reset here.
                            decryptStreamAES(efi.key, efi.IV, msTemp, msPT)
                        Case enumEncryptionType.AES Or enumEncryptionType.RSA
                            Dim msTemp1 As New MemoryStream
                            Dim msTemp2 As New MemoryStream
                            Dim msAES As New MemoryStream
                            Dim formPassword As New formPasswordOpenFile

                            ' For the combined type the RSA layer is removed into msTemp2 first.
                            ' The AES salt and IV are then read from the start of that plaintext.
                            efi.setRSAKeyAndIV(msBody)

                            msBody.CopyTo(msTemp1)
                            msTemp1.Position = 0
                            decryptStreamRSA(msTemp1, efi.rsaKeyContainerName, efi.key, efi.IV, msTemp2)
                            msTemp2.Position = 0

                            efi.setAESSaltAndIV(msTemp2)

                            formPassword.encryptionFileInfo = efi
                            formPassword.ShowDialog()
                            If formPassword.cancelled Then
                                decryptFromStream = Nothing
                                Exit Function
                            End If

                            ' Copies from msTemp2's current position, just past the salt and IV,
                            ' so msAES holds only the AES ciphertext.
                            msTemp2.CopyTo(msAES)
                            msAES.Position = 0
                            decryptStreamAES(efi.key, efi.IV, msAES, msPT)
                    End Select

                End Using

            Catch ex As Exception
                Dim message As String

                ' A wrong key shows up as an exception here. This one HResult is reported as
                ' "Incorrect password."; any other error shows its own message. Retry repeats the
                ' whole read from the file.
                If ex.HResult = -2146233296 Then
                    message = "Incorrect password."
                Else
                    message = ex.Message
                End If

                retry = _messageBox.Show(message, "File open error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Retry

                ' Setting msPT to Nothing makes the function return Nothing once the loop ends.
                If Not retry Then msPT = Nothing

                Dim exceptionData As IDictionary = ex.Data
            End Try
        End While

        decryptFromStream = msPT
    End Function

    ''' <summary>
    ''' Lengths are compared first. ToArray copies the whole buffer whatever the Position, so the
    ''' Position resets only leave both streams rewound.
    ''' </summary>
    Public Function CompareMemoryStreams(ms1 As MemoryStream, ms2 As MemoryStream) As Boolean
        If ms1.Length <> ms2.Length Then
            CompareMemoryStreams = False
        Else
            ms1.Position = 0
            ms2.Position = 0

            CompareMemoryStreams = ms1.ToArray().SequenceEqual(ms2.ToArray())
        End If
    End Function

    ''' <summary>
    ''' encryptedKey is an RSA-wrapped key that the application container unwraps. Its length sets
    ''' the AES key size, so it must be 16, 24 or 32 bytes or the assignment throws. A new IV per
    ''' call makes identical input encrypt differently. The salt is only written out, not used in
    ''' the encryption.
    ''' </summary>
    Public Sub encryptStreamAES(msIn As MemoryStream, encryptedKey() As Byte, salt() As Byte, msOut As MemoryStream)
        Using aes As Aes = Aes.Create()
            aes.Padding = PaddingMode.PKCS7

            Dim key As Byte()

            ' this user's rsa private key is used to decrypt the aes key.
            Using rsa = getRSACryptoServiceProvider(applicationKeyContainerName, RSAkeyLength)
                ' OAEP padding (True) must match the padding used when the key was wrapped.
                key = rsa.Decrypt(encryptedKey, True)
            End Using

            aes.Key = key

            aes.GenerateIV()

            ' Prepend the salt. The salt preceeds the IV in the output

            Dim saltLength As Byte() = BitConverter.GetBytes(salt.Length)

            msOut.Write(saltLength, 0, saltLength.Length)
            msOut.Write(salt, 0, salt.Length)

            ' Prepend the IV. The IV preceeds the encrypted data in the output

            Dim ivLength As Byte() = BitConverter.GetBytes(aes.IV.Length)

            msOut.Write(ivLength, 0, ivLength.Length)
            msOut.Write(aes.IV, 0, aes.IV.Length)

            ' now encrypt the input stream and write it to the msOut stream.

            Dim encryptor As ICryptoTransform = aes.CreateEncryptor(key, aes.IV)
            ' The CryptoStream is not disposed, because disposing it would also close msOut, which
            ' callers still read afterwards. FlushFinalBlock writes the PKCS7 padding.
            Dim encryptedStream As CryptoStream = New CryptoStream(msOut, encryptor, CryptoStreamMode.Write)
            msIn.CopyTo(encryptedStream)
            encryptedStream.FlushFinalBlock()

            zeroBytes(key)
        End Using
    End Sub

    ''' <summary>
    ''' msBody must hold only the AES ciphertext, since the caller has already read the salt and IV.
    ''' The key is unwrapped with the same application container and OAEP as in encryptStreamAES.
    ''' </summary>
    Public Sub decryptStreamAES(encryptedKey() As Byte, iv() As Byte, msBody As MemoryStream, msOut As MemoryStream)
        Using aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create
            Dim key() As Byte

            ' For some reason (even though the sc storage provider is set to the special one I created) the user's private key
            ' is not triggering the login dialog box even though its key container is marked with needing a password. Therefore
            ' the RSA part of the certificate is being used here to decrypt the aes key instead of the password.

            Using rsa = getRSACryptoServiceProvider(applicationKeyContainerName, RSAkeyLength)
                key = rsa.Decrypt(encryptedKey, True)
            End Using

            aes.Padding = PaddingMode.PKCS7

            Dim decryptor As ICryptoTransform = aes.CreateDecryptor(key, iv)
            msBody.Position = 0

            Using cs As New CryptoStream(msBody, decryptor, CryptoStreamMode.Read)
                cs.CopyTo(msOut)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Hybrid encryption with a random 128-bit AES key and IV for each call, where the key is
    ''' wrapped with the certificate's public key using OAEP. With a 3072-bit key the wrapped block
    ''' is 384 bytes. The output is therefore 4 bytes holding 384, 384 bytes, 4 bytes holding 16,
    ''' the 16-byte IV, and then the ciphertext.
    ''' </summary>
    Public Sub encryptStreamRSA(msIn As MemoryStream, x509 As X509Certificate2, ByRef msOut As MemoryStream)
        Using aes As Aes = Aes.Create()
            ' ANSIX923 padding must match decryptStreamRSA; the AES-only path uses PKCS7 instead.
            aes.Padding = PaddingMode.ANSIX923
            aes.KeySize = AESkeySize

            aes.GenerateKey()

            Dim key() As Byte = aes.Key

            aes.GenerateIV()

            'Remove the certificate private key from the pipe, since we only provide the public key
            'Using the public key we cannot decrypt.
            Using provider As RSACryptoServiceProvider = TryCast(x509.PublicKey.Key, RSACryptoServiceProvider)
                Dim buf() As Byte = provider.Encrypt(key, True)

                Dim keyLength As Byte() = BitConverter.GetBytes(buf.Length)

                msOut.Write(keyLength, 0, keyLength.Length)
                msOut.Write(buf, 0, buf.Length)

                Dim ivLength As Byte() = BitConverter.GetBytes(aes.IV.Length)

                msOut.Write(ivLength, 0, ivLength.Length)
                msOut.Write(aes.IV, 0, aes.IV.Length)

                Using encryptor = aes.CreateEncryptor(key, aes.IV)
                    'First create the MS in which the AES cryptostream will write its data to
                    Dim msBitBucket As New MemoryStream
                    'then create a stream according our specifications
                    Dim AEScryptoStream As CryptoStream = New CryptoStream(msBitBucket, encryptor, CryptoStreamMode.Write)
                    'Pipe the plaintext to the RSA encrypted stream
                    msIn.CopyTo(AEScryptoStream)
                    'Flush the final block
                    AEScryptoStream.FlushFinalBlock()
                    'Now write the AES encrypted data from the bitbucket (B) to the caller's stream (A)
                    msBitBucket.Position = 0
                    ' The ciphertext is completed in its own buffer and then appended after the
                    ' key and IV blocks already in msOut.
                    msBitBucket.CopyTo(msOut)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' key is the wrapped AES key read from the file. It is unwrapped with the private key in the
    ''' named container, so decryption needs that container on this machine. msBody is rewound to 0
    ''' and must hold only ciphertext.
    ''' </summary>
    Public Sub decryptStreamRSA(msBody As MemoryStream, rsaKeyContainerName As String, key() As Byte, iv() As Byte, ByRef msOut As MemoryStream)
        Using aes As Aes = Aes.Create
            aes.Padding = PaddingMode.ANSIX923

            Dim decryptedKey() As Byte

            Using rsa As RSACryptoServiceProvider = getRSACryptoServiceProvider(rsaKeyContainerName, RSAkeyLength)
                'Before any data can be extracted from the source stream, decrypt the key.

                decryptedKey = rsa.Decrypt(key, True)
            End Using

            Dim decryptor As ICryptoTransform = aes.CreateDecryptor(decryptedKey, iv)
            msBody.Position = 0

            Using cs As New CryptoStream(msBody, decryptor, CryptoStreamMode.Read)
                cs.CopyTo(msOut)
            End Using
        End Using
    End Sub

    Private Function getBytes(ms As MemoryStream) As Byte()
        Dim length(3) As Byte

        ms.Read(length, 0, 4)
        Dim len As Integer = BitConverter.ToInt32(length, 0)
        Dim value(len - 1) As Byte

        ms.Read(value, 0, len)

        Return value
    End Function

    Private Sub setBytes(ByRef target() As Byte, setting As Byte())
        Dim setLengthBytes As Byte() = BitConverter.GetBytes(setting.Count)

        If target Is Nothing Then
            ReDim target(setLengthBytes.Count + setting.Count - 1)
        Else
            ReDim Preserve target(target.Count + setLengthBytes.Count + setting.Count - 1)
        End If

        setLengthBytes.CopyTo(target, target.Count - (setLengthBytes.Count + setting.Count))
        setting.CopyTo(target, target.Count - setting.Count)
    End Sub

    ''' <summary>
    ''' Works on a clone, so the current encryptionFileInfo stays unchanged if the user cancels or
    ''' decryptFromFile throws. A .zip is read as it is; a .pzc is read through its header, which
    ''' tells whether a password is asked.
    ''' </summary>
    Public Function fileOpen() As Boolean
        Dim openFile As New OpenFileDialog

        openFile.Filter = "ZIP file|*.zip|JalnoVex file (.pzc)|*.pzc"

        Dim tempEncryptionFileInfo As classEncryptionFileInfo

        ' With no current document a default info is used. Otherwise the user is first offered a
        ' save, and Cancel aborts the open without changes.
        If encryptionFileInfo Is Nothing Then
            tempEncryptionFileInfo = New classEncryptionFileInfo
            tempEncryptionFileInfo.setDefault
        Else
            If DialogResult.Cancel = queryEntitySave() Then
                fileOpen = False
                Exit Function
            Else
                tempEncryptionFileInfo = encryptionFileInfo.deepClone
            End If
        End If

        openFile.FileName = tempEncryptionFileInfo.fileName

        ' Only zip preselects a filter; other types keep the dialog's default index.
        Select Case tempEncryptionFileInfo.fileType
            Case enumFileType.zip
                openFile.FilterIndex = 1
                openFile.DefaultExt = "zip"
        End Select

        openFile.InitialDirectory = user.getDirectoryName("documentDirectory", Nothing)

        openFile.Title = "Open " + Application.ProductName + " file"

        If openFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            tempEncryptionFileInfo.fileName = openFile.FileName

            ' FilterIndex is 1-based. For .pzc files encryptionType stays as cloned, because
            ' decryptFromStream reads the real type from the file header.
            Select Case openFile.FilterIndex
                Case 1
                    tempEncryptionFileInfo.encryptionType = enumEncryptionType.none
                    tempEncryptionFileInfo.fileType = enumFileType.zip
                Case 2
                    tempEncryptionFileInfo.fileType = enumFileType.Contractor
            End Select
            tempEncryptionFileInfo.zipArchive = decryptFromFile(tempEncryptionFileInfo)
            ' Nothing means the user cancelled a password or retry prompt, so encryptionFileInfo
            ' keeps the previous document.
            If tempEncryptionFileInfo.zipArchive Is Nothing Then Return False

            encryptionFileInfo = tempEncryptionFileInfo

            fileOpen = True
        Else
            fileOpen = False
        End If
    End Function

    ''' <summary>
    ''' The stream must hold a plain zip; no header is parsed. Encryption settings come from the
    ''' clone or the defaults. If the ZipArchive constructor throws, encryptionFileInfo is left
    ''' unchanged.
    ''' </summary>
    Public Function webOpen(newFileName As String, ms As MemoryStream) As Boolean
        Dim tempEncryptionFileInfo As classEncryptionFileInfo

        If encryptionFileInfo Is Nothing Then
            tempEncryptionFileInfo = New classEncryptionFileInfo
            tempEncryptionFileInfo.setDefault
        Else
            If DialogResult.Cancel = queryEntitySave() Then
                webOpen = False
                Exit Function
            Else
                tempEncryptionFileInfo = encryptionFileInfo.deepClone
            End If
        End If
        tempEncryptionFileInfo.zipArchive = New ZipArchive(ms)
        tempEncryptionFileInfo.fileName = newFileName
        encryptionFileInfo = tempEncryptionFileInfo
        webOpen = True
    End Function

    ''' <summary>
    ''' Needs encryptionFileInfo to be set. Filter 1 saves a plain zip, 2 a header file with no
    ''' encryption, and 3 a header file whose encryption settings come from the password form. Any
    ''' fileType other than Contractor or zip preselects filter 3.
    ''' </summary>
    Public Function fileSaveAs() As Boolean
        Dim saveFile As New SaveFileDialog

        saveFile.FileName = encryptionFileInfo.fileName

        saveFile.Filter = "ZIP file (.zip) unencrypted|*.zip|JalnoVex file (.pzc)|*.pzc|Encrypted JalnoVex file (.pzc)|*.pzc"

        If encryptionFileInfo.fileName = "" Then
            saveFile.DefaultExt = "zip"
            saveFile.FilterIndex = 1

        Else
            saveFile.DefaultExt = System.IO.Path.GetExtension(encryptionFileInfo.fileName)

            Select Case encryptionFileInfo.fileType
                Case enumFileType.Contractor
                    saveFile.FilterIndex = 2
                Case enumFileType.zip
                    saveFile.FilterIndex = 1
                Case Else
                    saveFile.FilterIndex = 3
            End Select
        End If

        saveFile.InitialDirectory = user.getDirectoryName("documentDirectory", Nothing)

        saveFile.Title = "Save JalnoVex file"

        If saveFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            encryptionFileInfo.fileName = saveFile.FileName

            Select Case saveFile.FilterIndex
                Case 1
                    encryptionFileInfo.fileType = enumFileType.zip
                    encryptionFileInfo.encryptionType = enumEncryptionType.none
                Case 2
                    encryptionFileInfo.encryptionType = enumEncryptionType.none
                    encryptionFileInfo.fileType = enumFileType.Contractor
                Case 3
                    encryptionFileInfo.fileType = enumFileType.Contractor
                    Dim frm As New form_securityPasswordNew With {.encryptionFileInfo = encryptionFileInfo}
                    showChild(frm)

                    If frm.Cancelled Then
                        fileSaveAs = False
                        Exit Function
                    End If
            End Select

            ' save writes whatever encryptionType the dialog steps left in encryptionFileInfo.
            fileSaveAs = save()
        Else
            fileSaveAs = False
        End If
    End Function

    ''' <summary>
    ''' The whole file is built in memory and handed to encryptToFile. Every save resets the key
    ''' container to the application one.
    ''' </summary>
    Public Function save() As Boolean
        Using stream As New IO.MemoryStream

            ' for now assume we use the internal key container to get the public key which will be stored in the .pzp file.

            encryptionFileInfo.useInternalPassword = False
            encryptionFileInfo.rsaKeyContainerName = applicationKeyContainerName

            ' The file holds the open archive, written out entry by entry as a zip (an empty zip
            ' when none is open).
            Using zip As New ZipArchive(stream, ZipArchiveMode.Create, True)
                If encryptionFileInfo.zipArchive IsNot Nothing Then
                    For Each entry As ZipArchiveEntry In encryptionFileInfo.zipArchive.Entries
                        Using source As Stream = entry.Open(), target As Stream = zip.CreateEntry(entry.FullName).Open()
                            source.CopyTo(target)
                        End Using
                    Next
                End If
            End Using

            Select Case encryptionFileInfo.encryptionType
                Case enumEncryptionType.none, enumEncryptionType.RSA, enumEncryptionType.AES Or enumEncryptionType.RSA
                    encryptToFile(stream, encryptionFileInfo, getInternalCertificate())
                ' AES alone passes no certificate, since only the RSA layer uses one; for none the
                ' certificate is passed but not used.
                Case enumEncryptionType.AES
                    encryptToFile(stream, encryptionFileInfo, Nothing)
            End Select
        End Using
        save = True
    End Function

    ''' <summary>
    ''' Repeats the question while saving fails or Save As is cancelled. Returns Yes only after a
    ''' successful save, otherwise No or Cancel. A document without a file name goes through
    ''' fileSaveAs.
    ''' </summary>
    Public Function queryEntitySave() As DialogResult
        queryEntitySave = DialogResult.Retry

        While queryEntitySave = DialogResult.Retry
            queryEntitySave = _messageBox.Show("Save the current file?", "Save", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If queryEntitySave = DialogResult.Yes Then
                If encryptionFileInfo.fileName = "" Then
                    If fileSaveAs() = False Then
                        queryEntitySave = DialogResult.Retry
                    End If
                Else
                    If save() = False Then
                        queryEntitySave = DialogResult.Retry
                    End If
                End If
            End If
        End While
    End Function

    ''' <summary>
    ''' Nothing returns False and "" returns True. Only the platform's invalid path characters are
    ''' checked.
    ''' </summary>
    Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        ' Determine if there are bad characters in the name.
        ' https://stackoverflow.com/questions/809276/what-is-the-best-way-to-check-for-invalid-characters-when-saving-a-file

        If name Is Nothing Then Return False
        For Each badChar As Char In System.IO.Path.GetInvalidPathChars
            If InStr(name, badChar) > 0 Then Return False
        Next

        ' Return true if we didn't find bad characters.
        Return True
    End Function

    Private Function verifyZipArchive() As Boolean
        Return True
    End Function
End Module
