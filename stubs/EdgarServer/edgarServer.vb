' Stand-in for the SEC EDGAR server (not its code), written from libEdgar's calls: formEdgar reads
' <base>edgar/full-index/YYYY/QTRn/xbrl.idx and <base><file name of an index line>, where <base> is the
' "edgarAddress" user setting (default https://www.sec.gov/Archives/). This server answers those GETs
' from a folder laid out like the Archives (edgar/full-index/..., edgar/data/...) on 127.0.0.1 and a
' free port, so runs and tests reach no other host.
' Run: mono EdgarServer.exe <folder>   (prints the base address, serves until Enter or the end of input)
Namespace EdgarServer

    Public Class edgarServer : Implements IDisposable

        Private ReadOnly listener As New HttpListener
        Private ReadOnly folder As String

        ''' <summary>The base address to give the edgarAddress setting, e.g. http://127.0.0.1:40123/.</summary>
        Public ReadOnly Property address As String

        Public Sub New(folder As String)
            Me.folder = Path.GetFullPath(folder)
            ' A port the system reports free at this moment.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            address = "http://127.0.0.1:" & port & "/"
            listener.Prefixes.Add(address)
            listener.Start()
            listener.BeginGetContext(AddressOf serve, Nothing)
        End Sub

        ''' <summary>Answers one request with the file under the folder at the request's path, or 404.</summary>
        Private Sub serve(ar As IAsyncResult)
            Dim context As HttpListenerContext
            Try
                context = listener.EndGetContext(ar)
            Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is HttpListenerException
                Return ' stopped
            End Try
            listener.BeginGetContext(AddressOf serve, Nothing)

            Dim fileName = Path.Combine(folder, Uri.UnescapeDataString(context.Request.Url.AbsolutePath.TrimStart("/"c)))
            Using response = context.Response
                If File.Exists(fileName) Then
                    Dim bytes = File.ReadAllBytes(fileName)
                    response.ContentType = "text/plain"
                    response.ContentLength64 = bytes.Length
                    response.OutputStream.Write(bytes, 0, bytes.Length)
                Else
                    response.StatusCode = 404
                End If
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub

        Public Shared Sub Main(args As String())
            Using server As New edgarServer(args(0))
                Console.WriteLine(server.address)
                Console.ReadLine()
            End Using
        End Sub

    End Class

End Namespace
