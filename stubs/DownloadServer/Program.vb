Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Stand-in for the download server: an HTTP server on 127.0.0.1 that clients reach as their proxy
''' (http_proxy), so it answers for any host. It serves the files of one folder by their names,
''' with their length, and 404 for a file it does not hold.
''' Usage: DownloadServer.exe PORT FOLDER
''' </summary>
Module Program
    Sub Main(args As String())
        Dim folder = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Console.WriteLine("Download server listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client, folder)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient, folder As String)
        Using client
            Dim stream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim request = reader.ReadLine()
            While reader.ReadLine() <> ""
            End While
            Dim target = request.Split(" "c)(1)
            Dim file = Path.Combine(folder, Uri.UnescapeDataString(target.Substring(target.LastIndexOf("/"c) + 1)))
            Dim found = IO.File.Exists(file)
            Dim body = If(found, IO.File.ReadAllBytes(file), Encoding.ASCII.GetBytes("Not Found"))
            Dim head = Encoding.ASCII.GetBytes(If(found, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") & vbCrLf &
                "Content-Type: application/octet-stream" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            If Not request.StartsWith("HEAD") Then stream.Write(body, 0, body.Length)
        End Using
    End Sub
End Module
