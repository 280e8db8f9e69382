' Stand-in for the outside web servers the program reads (not their code): the SEC EDGAR Archives
' (formEdgar reads <base>edgar/full-index/YYYY/QTRn/xbrl.idx and <base><file name of an index line>,
' where <base> is the EDGAR_ADDRESS environment variable, EDGAR's own https://www.sec.gov/Archives/
' by default) and the XBRL documents of www.xbrl.org and xbrl.sec.gov (the unit and data type
' registries and the schemas a filing imports, read at their http:// addresses).
' It answers GETs from a folder laid out by host and path (web/www.sec.gov/Archives/edgar/...,
' web/www.xbrl.org/utr/...) on 127.0.0.1 and a free port: a request for an absolute address of
' another host, as a program sends it to its proxy (http_proxy), is answered from
' <folder>/<host>/<path>; any other from <folder>/<path>. So runs and tests reach no other host.
' Run: mono EdgarServer.exe <folder>   (prints the base address, serves until Enter or the end of input)
'      mono EdgarServer.exe <folder> <program> [arguments]   (starts the program with http_proxy set to
'      the server and EDGAR_ADDRESS to its www.sec.gov/Archives/ folder, serves until the program ends)
Namespace EdgarServer

    Public Class edgarServer : Implements IDisposable

        Private ReadOnly listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly folder As String

        ''' <summary>The server's base address, e.g. http://127.0.0.1:40123/.</summary>
        Public ReadOnly Property address As String

        Public Sub New(folder As String)
            Me.folder = Path.GetFullPath(folder)
            listener.Start()
            address = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
            listener.BeginAcceptTcpClient(AddressOf serve, Nothing)
        End Sub

        ''' <summary>Answers one request with the file under the folder at the request's host and path, or 404.</summary>
        Private Sub serve(ar As IAsyncResult)
            Dim accepted As Sockets.TcpClient
            Try
                accepted = listener.EndAcceptTcpClient(ar)
            Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is Sockets.SocketException
                Return ' stopped
            End Try
            listener.BeginAcceptTcpClient(AddressOf serve, Nothing)

            Using client = accepted, stream = client.GetStream, reader As New StreamReader(stream, Text.Encoding.ASCII)
                ' "GET <target> HTTP/1.1", then headers up to an empty line, which are not used.
                Dim target = reader.ReadLine()?.Split(" "c).ElementAtOrDefault(1)
                While Not String.IsNullOrEmpty(reader.ReadLine())
                End While
                If target Is Nothing Then Return
                If target.StartsWith("http://") Then
                    Dim uri As New Uri(target)
                    target = If(uri.IsLoopback, "", uri.Host) & uri.AbsolutePath
                End If
                Dim fileName = Path.Combine(folder, Uri.UnescapeDataString(target.TrimStart("/"c)))
                Dim found = File.Exists(fileName)
                Dim body = If(found, File.ReadAllBytes(fileName), New Byte() {})
                Dim head = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & If(found, "200 OK", "404 Not Found") & vbCrLf &
                                                        "Content-Type: text/plain" & vbCrLf &
                                                        "Content-Length: " & body.Length & vbCrLf &
                                                        "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
        End Sub

        Public Shared Sub Main(args As String())
            Using server As New edgarServer(args(0))
                Console.WriteLine(server.address)
                If args.Length = 1 Then
                    Console.ReadLine()
                Else
                    Dim start As New ProcessStartInfo(args(1), String.Join(" ", args.Skip(2).Select(Function(a) """" & a & """"))) With {.UseShellExecute = False}
                    start.EnvironmentVariables("http_proxy") = server.address
                    start.EnvironmentVariables("EDGAR_ADDRESS") = server.address & "www.sec.gov/Archives/"
                    Process.Start(start).WaitForExit()
                End If
            End Using
        End Sub

    End Class

End Namespace
