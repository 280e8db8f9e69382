' Stand-in for Pluralsight.Crypto (not that library's code), written from module_sys_Encryption's calls:
' a named key container in which self-signed certificates are made. The certificate is built here as
' DER (X.509 v3, signed with SHA-256 and the container's RSA key), since Mono has no CertificateRequest.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Namespace Pluralsight.Crypto

    ''' <summary>
    ''' The key container named ContainerName. Its key is the one RSACryptoServiceProvider opens with the
    ''' same container name; when the container is empty a key of KeyBitLength bits is made and kept there.
    ''' </summary>
    Public Class CryptContext
        Implements IDisposable

        Public Property ContainerName As String

        Private isOpen As Boolean

        Public Sub Open()
            If String.IsNullOrEmpty(ContainerName) Then Throw New InvalidOperationException("ContainerName is not set.")
            isOpen = True
        End Sub

        ''' <summary>
        ''' A certificate for the container's key whose subject and issuer are properties.distinguishedName,
        ''' valid from now for five years, with a random serial number and the container's private key.
        ''' </summary>
        Public Function CreateSelfSignedCertificate(properties As SelfSignedCertProperties) As X509Certificate2
            If Not isOpen Then Throw New InvalidOperationException("The context is not open.")
            Dim rsa As New RSACryptoServiceProvider(properties.KeyBitLength, containerParameters(properties))
            Dim publicKey As RSAParameters = rsa.ExportParameters(False)
            Dim name As Byte() = properties.distinguishedName.RawData
            Dim serial(15) As Byte
            Using rng = RandomNumberGenerator.Create()
                rng.GetBytes(serial)
            End Using
            serial(0) = CByte((serial(0) And &H7F) Or &H1)
            Dim validFrom As Date = Date.UtcNow.AddMinutes(-5)

            Dim sha256WithRSA As Byte() = der(&H30, oid(1, 2, 840, 113549, 1, 1, 11), {5, 0})
            Dim rsaKey As Byte() = der(&H30, derInteger(publicKey.Modulus), derInteger(publicKey.Exponent))
            Dim subjectPublicKeyInfo As Byte() = der(&H30, der(&H30, oid(1, 2, 840, 113549, 1, 1, 1), {5, 0}), bitString(rsaKey))
            Dim tbsCertificate As Byte() = der(&H30,
                der(&HA0, derInteger({2})), derInteger(serial), sha256WithRSA, name,
                der(&H30, utcTime(validFrom), utcTime(validFrom.AddYears(5))), name, subjectPublicKeyInfo)
            Dim signature As Byte() = rsa.SignData(tbsCertificate, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)

            Dim certificate As New X509Certificate2(der(&H30, tbsCertificate, sha256WithRSA, bitString(signature)))
            Return certificate.CopyWithPrivateKey(rsa)
        End Function

        Private Function containerParameters(properties As SelfSignedCertProperties) As CspParameters
            Dim cspParams As New CspParameters With {.KeyContainerName = ContainerName}
            If Not properties.IsPrivateKeyExportable Then cspParams.Flags = CspProviderFlags.UseNonExportableKey
            Return cspParams
        End Function

#Region "DER"
        ''' <summary>A DER element: tag, length (short or long form), then the contents in order.</summary>
        Private Shared Function der(tag As Byte, ParamArray contents As Byte()()) As Byte()
            Dim body As Byte() = contents.SelectMany(Function(c) c).ToArray
            Dim length As New List(Of Byte)
            If body.Length < &H80 Then
                length.Add(CByte(body.Length))
            Else
                Dim n As Integer = body.Length
                While n > 0
                    length.Insert(0, CByte(n And &HFF))
                    n >>= 8
                End While
                length.Insert(0, CByte(&H80 Or length.Count))
            End If
            Return {tag}.Concat(length).Concat(body).ToArray
        End Function

        ''' <summary>An INTEGER from unsigned big-endian bytes: leading zeros dropped, a zero put back before a high bit.</summary>
        Private Shared Function derInteger(value As Byte()) As Byte()
            Dim digits As Byte() = value.SkipWhile(Function(b) b = 0).ToArray
            If digits.Length = 0 OrElse (digits(0) And &H80) <> 0 Then digits = {CByte(0)}.Concat(digits).ToArray
            Return der(&H2, digits)
        End Function

        Private Shared Function oid(ParamArray arcs As Integer()) As Byte()
            Dim body As New List(Of Byte) From {CByte(40 * arcs(0) + arcs(1))}
            For Each arc As Integer In arcs.Skip(2)
                Dim base128 As New List(Of Byte) From {CByte(arc And &H7F)}
                arc >>= 7
                While arc > 0
                    base128.Insert(0, CByte(&H80 Or (arc And &H7F)))
                    arc >>= 7
                End While
                body.AddRange(base128)
            Next
            Return der(&H6, body.ToArray)
        End Function

        Private Shared Function bitString(value As Byte()) As Byte()
            Return der(&H3, {0}, value)
        End Function

        Private Shared Function utcTime(value As Date) As Byte()
            Return der(&H17, Text.Encoding.ASCII.GetBytes(value.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture) & "Z"))
        End Function
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            isOpen = False
        End Sub

    End Class

End Namespace
