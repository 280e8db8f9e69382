Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Connects to a host on port 443 and checks its TLS certificate, reporting problems in message
''' boxes or on the console.
''' </summary>
Public Class SslTcpClient
    Private Shared certificateErrors As Hashtable = New Hashtable()
    ''' <summary>
    ''' Shared by all callers: holds the certificate of the last server that passed validation and
    ''' is replaced on each successful check.
    ''' </summary>
    Private Shared _X509 As System.Security.Cryptography.X509Certificates.X509Certificate2
    Public Shared Property X509 As System.Security.Cryptography.X509Certificates.X509Certificate2
        Get
            Return _X509
        End Get
        Set(value As System.Security.Cryptography.X509Certificates.X509Certificate2)
            _X509 = value
        End Set
    End Property
    ' The following method is invoked by the RemoteCertificateValidationDelegate.
    Public Shared Function ValidateServerCertificate(
          sender As Object,
          certificate As X509Certificate,
          chain As X509Chain,
          policyErrors As SslPolicyErrors) As Boolean
        ' Runs inside AuthenticateAsClient. With no policy errors the certificate is shown in a
        ' modal dialog, and the handshake waits until the user closes it.
        If policyErrors = SslPolicyErrors.None Then
            X509 = New System.Security.Cryptography.X509Certificates.X509Certificate2(certificate)
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                X509Certificate2UI.DisplayCertificate(X509)
            Else
                ' Mono has no certificate dialog (X509Certificate2UI is not implemented there).
                _messageBox.Show(X509.ToString(False), "Certificate", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return True
        End If
        ' Each set flag adds its own text, so a certificate with several problems lists all of
        ' them.
        Dim strMsg As String = ""
        If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) <> 0 Then
            strMsg = stringAdd("Remote certificate chain errors", strMsg, "")
        End If
        If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) <> 0 Then
            strMsg = stringAdd("Remote certificate name mismatch", strMsg, "")
        End If
        If (policyErrors And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) <> 0 Then
            strMsg = stringAdd("Remote certificate not available", strMsg, "")
        End If

        ' Returning False makes AuthenticateAsClient throw AuthenticationException, so the caller
        ' reports that exception after this box.
        _messageBox.Show(strMsg, "Certificate error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

        ' Do not allow this client to communicate with unauthenticated servers.
        Return False
    End Function
    ''' <summary>
    ''' Connects only to run the TLS handshake; serverName is the name the certificate must match
    ''' and may differ from machineName. Nothing is returned; failures are shown to the user.
    ''' </summary>
    Public Shared Sub validateServer(ByVal machineName As String, ByVal serverName As String)
        ' Create a TCP/IP client socket.
        ' machineName is the host running the server application.
        Dim sslStream As SslStream
        ' Starts as Nothing so the Catch closes the socket only when the connection was made.
        Dim client As TcpClient = Nothing
        Try
            client = New TcpClient(machineName, 443)

            ' Create an SSL stream that will close the client's stream.
            sslStream = New SslStream(
            client.GetStream(),
            False,
            New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate),
            Nothing
            )
        Catch ex As Exception
            ' Clears the wait cursor before the message box is shown.
            Application.UseWaitCursor = False
            _messageBox.Show(ex.Message, "Server error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            If client IsNot Nothing Then
                client.Close()
            End If
            Exit Sub
        End Try
        ' The server name must match the name on the server certificate
        Try
            ' A rejected certificate surfaces here as AuthenticationException; its inner
            ' exception, when present, carries the underlying reason.
            sslStream.AuthenticateAsClient(serverName)
        Catch ex As AuthenticationException
            Application.UseWaitCursor = False
            Dim strEx As String = "Exception:" + ex.Message
            If ex.InnerException IsNot Nothing Then
                strEx = strEx + vbNewLine + "Inner exception:" + ex.InnerException.Message
            End If
            _messageBox.Show(strEx, "Certificate error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            client.Close()
            Exit Sub
        Catch ex As Exception
            _messageBox.Show(ex.Message, "Certificate error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            client.Close()
            Exit Sub
        End Try
        sslStream.Close()
        client.Close()

    End Sub

    ''' <summary>
    ''' Console test client. Connection failures are not caught here and reach the caller; only
    ''' authentication failures are handled.
    ''' </summary>
    Public Shared Sub RunClient(ByVal machineName As String, ByVal serverName As String)
        ' Create a TCP/IP client socket.
        ' machineName is the host running the server application.
        Dim client As New TcpClient(machineName, 443)
        Console.WriteLine("Client connected.")
        ' Create an SSL stream that will close the client's stream.
        Dim sslStream As New SslStream(
            client.GetStream(),
            False,
            New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate),
            Nothing
            )
        ' The server name must match the name on the server certificate.
        Try
            sslStream.AuthenticateAsClient(serverName)
        Catch ex As AuthenticationException
            Console.WriteLine("Exception: {0}", ex.Message)
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine("Inner exception: {0}", ex.InnerException.Message)
            End If
            Console.WriteLine("Authentication failed - closing the connection.")
            client.Close()
            Return
        Catch
            client.Close()
            Throw
        End Try
        ' Encode a test message into a byte array.
        ' Signal the end of the message using the "<EOF>".
        Dim messsage As Byte() = System.Text.Encoding.UTF8.GetBytes("Hello from the client.<EOF>")
        Try
            ' Send hello message to the server. 
            sslStream.Write(messsage)
            sslStream.Flush()
            ' Read message from the server.
            Dim serverMessage As String = ReadMessage(sslStream)
            Console.WriteLine("Server says: {0}", serverMessage)
        Finally
            ' Close the client connection.
            client.Close()
        End Try
        Console.WriteLine("Client closed.")
    End Sub
    ''' <summary>
    ''' Reads until "&lt;EOF&gt;" appears or the server closes the stream (Read returns 0). The
    ''' returned text includes the marker.
    ''' </summary>
    Private Shared Function ReadMessage(ByVal sslStream As SslStream) As String
        ' Read the  message sent by the server.
        ' The end of the message is signaled using the
        ' "<EOF>" marker.
        Dim buffer As Byte() = New Byte(2047) {}
        Dim messageData As StringBuilder = New StringBuilder()
        Dim bytes = -1
        ' Use Decoder class to convert from bytes to UTF8
        ' in case a character spans two buffers.
        Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
        Do
            ' Read the client's test message.
            bytes = sslStream.Read(buffer, 0, buffer.Length)
            Dim chars As Char() = New Char(decoder.GetCharCount(buffer, 0, bytes) - 1) {}
            decoder.GetChars(buffer, 0, bytes, chars, 0)
            ' The whole accumulated text is searched each pass, so a marker split across two reads
            ' is still found.
            messageData.Append(chars)
            ' Check for EOF or an empty message.
            If messageData.ToString().IndexOf("<EOF>") <> -1 Then
                Exit Do
            End If
        Loop While bytes <> 0
        Return messageData.ToString()
    End Function
    Private Shared Sub DisplayUsage()
        Console.WriteLine("To start the client specify:")
        Console.WriteLine("clientSync machineName [serverName]")
        Environment.[Exit](1)
    End Sub
    ''' <summary>
    ''' DisplayUsage ends the process with exit code 1, so args(0) is reached only with at least one
    ''' argument. Without a second argument the certificate must match machineName.
    ''' </summary>
    Public Shared Function sslMain(args As String()) As Integer
        Dim machineName As String = Nothing
        Dim serverName As String = Nothing
        If args Is Nothing OrElse args.Length < 1 Then
            DisplayUsage()
        End If
        ' User can specify the machine name and server name.
        ' Server name must match the name on the server's certificate. 
        machineName = args(0)
        If args.Length < 2 Then
            serverName = machineName
        Else
            serverName = args(1)
        End If
        RunClient(machineName, serverName)
        Return 0
    End Function
End Class
