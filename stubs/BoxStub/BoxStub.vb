' Stand-in for the box's value service (read by frmMain's TryLink / SerLineValue_Load / ClsLink).
' Usage: BoxStub PORT VALUE1 VALUE2 ...  Listens on 127.0.0.1:PORT; a request line "index channel size"
' is answered with the line VALUE(index + 1) (channel and size are not used); an index it was given no value for
' closes the connection unanswered.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Module BoxStub
    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                Dim request As String = New StreamReader(stream).ReadLine()
                If request Is Nothing Then Continue Do
                Dim index As Integer = CInt(request.Split(" "c)(0))
                If index < 0 OrElse index + 1 >= args.Length Then Continue Do
                Dim writer As New StreamWriter(stream) With {.NewLine = vbLf}
                writer.WriteLine(args(index + 1))
                writer.Flush()
            End Using
        Loop
    End Sub
End Module
