''' <summary>
''' Holds one X.509 certificate together with fields copied out of it. load resets flags to zero,
''' takes the friendly name from module_sys_Encryption.getFriendlyName, copies the thumbprint and
''' serial number, and turns the effective and expiration date strings back into Date values with
''' CDate, so that parse follows the current culture's date format. getPublicKeyString and store
''' both read the x509 property, so load or a direct x509 assignment must come first; on an empty
''' instance getPublicKeyString raises a NullReferenceException. store passes the certificate to
''' module_sys_Encryption.saveCertificateInStore and returns True once that call returns, or returns
''' False without calling it when x509 is Nothing.
''' </summary>
Public Class classCertificateInfo
    Private _flags As Integer
    Public Property flags As Integer
        Get
            Return _flags
        End Get
        Set(value As Integer)
            _flags = value
        End Set
    End Property
    Private _friendlyName As String
    Public Property friendlyName As String
        Get
            Return _friendlyName
        End Get
        Set(value As String)
            _friendlyName = value
        End Set
    End Property
    Private _thumbprint As String
    Public Property thumbprint As String
        Get
            Return _thumbprint
        End Get
        Set(value As String)
            _thumbprint = value
        End Set
    End Property
    Private _validFrom As Date
    Public Property validFrom As Date
        Get
            Return _validFrom
        End Get
        Set(value As Date)
            _validFrom = value
        End Set
    End Property
    Private _validTo As Date
    Public Property validTo As Date
        Get
            Return _validTo
        End Get
        Set(value As Date)
            _validTo = value
        End Set
    End Property
    Private _serialNumber As String
    Public Property serialNumber As String
        Get
            Return _serialNumber
        End Get
        Set(value As String)
            _serialNumber = value
        End Set
    End Property
    Private _x509 As System.Security.Cryptography.X509Certificates.X509Certificate2
    Public Property x509 As System.Security.Cryptography.X509Certificates.X509Certificate2
        Get
            Return _x509
        End Get
        Set(value As System.Security.Cryptography.X509Certificates.X509Certificate2)
            _x509 = value
        End Set
    End Property
    Public Sub load(newX509 As System.Security.Cryptography.X509Certificates.X509Certificate2)
        flags = 0
        friendlyName = module_sys_Encryption.getFriendlyName(newX509)
        thumbprint = newX509.Thumbprint
        validFrom = CDate(newX509.GetEffectiveDateString)
        validTo = CDate(newX509.GetExpirationDateString)
        serialNumber = newX509.SerialNumber
        x509 = newX509
    End Sub
    Public Function getPublicKeyString() As String
        Return x509.GetPublicKeyString
    End Function
    Public Function store() As Boolean
        Dim bSuccess As Boolean = False
        If x509 IsNot Nothing Then
            module_sys_Encryption.saveCertificateInStore(x509)
            bSuccess = True
        End If
        Return bSuccess
    End Function
End Class
