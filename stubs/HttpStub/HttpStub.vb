' Stand-in for the vendor's web servers (update.example, updates.example): serves the files of one
' folder, by the last part of the asked path, for any host name. Runs reach it as their http_proxy.
' Usage: HttpStub.exe PORT FOLDER
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module HttpStub
    Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Try
                    Serve(stream, folder)
                Catch ex As IOException
                End Try
            End Using
        Loop
    End Sub

    Private Sub Serve(stream As NetworkStream, folder As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim request As String = reader.ReadLine()
        If request Is Nothing Then Return
        Do While reader.ReadLine() <> ""
        Loop
        ' "GET http://host/a/b/file HTTP/1.1" through a proxy, "GET /a/b/file HTTP/1.1" without.
        Dim target As String = request.Split(" "c)(1)
        Dim name As String = Uri.UnescapeDataString(target.Substring(target.LastIndexOf("/"c) + 1).Split("?"c)(0))
        Dim file As String = Path.Combine(folder, name)
        Dim body As Byte() = Encoding.ASCII.GetBytes("not found")
        Dim status As String = "404 Not Found"
        If name <> "" AndAlso IO.File.Exists(file) Then
            body = IO.File.ReadAllBytes(file)
            status = "200 OK"
        End If
        Console.WriteLine(request & " -> " & status)
        Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf &
            "Content-Type: application/octet-stream" & vbCrLf & "Content-Length: " & body.Length & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub
End Module
