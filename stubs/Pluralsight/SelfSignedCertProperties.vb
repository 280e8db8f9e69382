' Stand-in for Pluralsight.Crypto (not that library's code), written from module_sys_Encryption's calls:
' what a self-signed certificate made by CryptContext.CreateSelfSignedCertificate is made of.
Imports System.Security.Cryptography.X509Certificates

Namespace Pluralsight.Crypto

    ''' <summary>
    ''' Subject name, key length and whether the private key may be exported.
    ''' </summary>
    Public Class SelfSignedCertProperties
        Public Property distinguishedName As X500DistinguishedName
        Public Property KeyBitLength As Integer = 2048
        Public Property IsPrivateKeyExportable As Boolean
    End Class

End Namespace
