' Stand-in for Pluralsight.Crypto (CryptContext, SelfSignedCertProperties), not the library's code:
' written from module_sys_Encryption's calls with the framework's CertificateRequest. The key pair lives
' in the named key container, where getRSACryptoServiceProvider opens it again.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' What a self-signed certificate is made of: subject name, key length and whether the private key
''' may be exported.
''' </summary>
Friend Class SelfSignedCertProperties
    Public Property distinguishedName As X500DistinguishedName
    Public Property KeyBitLength As Integer = 2048
    Public Property IsPrivateKeyExportable As Boolean
End Class

''' <summary>
''' A key container (ContainerName) in which self-signed certificates are made. An existing key in
''' the container is reused; otherwise a new one of KeyBitLength bits is created and kept there.
''' </summary>
Friend Class CryptContext
    Implements IDisposable

    Public Property ContainerName As String

    Private isOpen As Boolean

    Public Sub Open()
        If String.IsNullOrEmpty(ContainerName) Then Throw New InvalidOperationException("ContainerName is not set.")
        isOpen = True
    End Sub

    ''' <summary>
    ''' A certificate for the container's key, signed by itself (SHA-256), valid from yesterday for
    ''' five years, with its private key attached.
    ''' </summary>
    Public Function CreateSelfSignedCertificate(properties As SelfSignedCertProperties) As X509Certificate2
        If Not isOpen Then Throw New InvalidOperationException("The context is not open.")
        Dim cspParams As New CspParameters With {.KeyContainerName = ContainerName, .KeyNumber = KeyNumber.Exchange}
        If Not properties.IsPrivateKeyExportable Then cspParams.Flags = CspProviderFlags.UseNonExportableKey
        Using rsa As New RSACryptoServiceProvider(properties.KeyBitLength, cspParams)
            rsa.PersistKeyInCsp = True
            Dim request As New CertificateRequest(properties.distinguishedName, rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Dim validFrom As DateTimeOffset = DateTimeOffset.Now.AddDays(-1)
            Return request.CreateSelfSigned(validFrom, validFrom.AddYears(5))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        isOpen = False
    End Sub

End Class
