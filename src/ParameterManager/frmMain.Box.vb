Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>Open connection to the box's value service, between TryLink and ClsLink.</summary>
    Private _link As TcpClient

#Region "FTP"
    ''' <summary>FTP request for a path on the box (My.Settings.BoxAddress, or host when given; port My.Settings.BoxFtpPort).</summary>
    Private Function BoxFtp(ByVal remotePath As String, ByVal method As String, ByVal host As String, ByVal keepAlive As Boolean) As FtpWebRequest
        If String.IsNullOrEmpty(host) Then host = My.Settings.BoxAddress
        Dim req As FtpWebRequest = CType(WebRequest.Create(New UriBuilder(Uri.UriSchemeFtp, host, My.Settings.BoxFtpPort, remotePath).Uri), FtpWebRequest)
        req.Method = method
        req.KeepAlive = keepAlive
        Return req
    End Function

    ''' <summary>Sends a file into a folder of the box under its own name. Returns UiStrings.ResultOk() or the error text.</summary>
    Friend Function FileFtpToBox(ByVal localPath As String, ByVal folder As String, ByVal host As String, ByVal keepAlive As Boolean) As String
        Try
            Dim data() As Byte = File.ReadAllBytes(localPath)
            Dim req As FtpWebRequest = BoxFtp(folder & "/" & Path.GetFileName(localPath), WebRequestMethods.Ftp.UploadFile, host, keepAlive)
            Using s As Stream = req.GetRequestStream()
                s.Write(data, 0, data.Length)
            End Using
            req.GetResponse().Close()
            Return UiStrings.ResultOk()
        Catch ex As Exception When TypeOf ex Is WebException OrElse TypeOf ex Is IOException
            Return ex.Message
        End Try
    End Function

    ''' <summary>Deletes every file in a folder of the box and in its subfolders. Returns UiStrings.ResultOk() or the error text.</summary>
    Friend Function FtpClearFolder(ByVal folder As String, ByVal host As String, ByVal keepAlive As Boolean) As String
        Try
            Dim lines As New List(Of String)
            Using reader As New StreamReader(BoxFtp(folder & "/", WebRequestMethods.Ftp.ListDirectoryDetails, host, keepAlive).GetResponse().GetResponseStream())
                Dim line As String = reader.ReadLine()
                Do While line IsNot Nothing
                    lines.Add(line)
                    line = reader.ReadLine()
                Loop
            End Using
            For Each line As String In lines
                ' Unix listing: eight fields, then the name; a leading "d" marks a subfolder.
                Dim name As String = folder & "/" & Regex.Match(line, "^(\S+\s+){8}(.*)$").Groups(2).Value
                If line.StartsWith("d") Then
                    Dim result As String = FtpClearFolder(name, host, keepAlive)
                    If result <> UiStrings.ResultOk() Then Return result
                Else
                    BoxFtp(name, WebRequestMethods.Ftp.DeleteFile, host, keepAlive).GetResponse().Close()
                End If
            Next
            Return UiStrings.ResultOk()
        Catch ex As Exception When TypeOf ex Is WebException OrElse TypeOf ex Is IOException
            Return ex.Message
        End Try
    End Function

    ''' <summary>Sends a file to the box's top folder and reports the result in the message grid (used by frmUpload).</summary>
    Friend Sub UploadToBox(ByVal localPath As String)
        Dim fileName As String = Path.GetFileName(localPath)
        Dim result As String = FileFtpToBox(localPath, UiStrings.EmptyText(), UiStrings.EmptyText(), False)
        If result = UiStrings.ResultOk() Then
            AddInfor(0, 0, UiStrings.MsgUploadPrefix() & fileName & UiStrings.MsgUploadDone())
        Else
            AddInfor(2, 0, UiStrings.MsgUploadPrefix() & fileName & UiStrings.MsgUploadFailed() & result)
        End If
    End Sub
#End Region

#Region "Value reads"
    ''' <summary>Connects to the box's value service (My.Settings.BoxAddress, My.Settings.BoxValuePort).
    ''' Returns 0, or the socket error code with its message in message.</summary>
    Private Function TryLink(ByRef message As String) As Integer
        Try
            _link = New TcpClient(My.Settings.BoxAddress, My.Settings.BoxValuePort)
            Return 0
        Catch ex As SocketException
            message = ex.Message
            Return ex.ErrorCode
        End Try
    End Function

    ''' <summary>Asks the box for one data point with the line "index channel size" and reads the
    ''' one-line answer into value. Returns 0, -1 when the box closed without answering, -2 on a read or write error.</summary>
    Private Function SerLineValue_Load(ByVal index As Integer, ByVal channel As Integer, ByRef value As String, ByVal size As Integer) As Integer
        Try
            Dim stream As NetworkStream = _link.GetStream()
            Dim writer As New StreamWriter(stream) With {.NewLine = vbLf, .AutoFlush = True}
            writer.WriteLine(String.Join(" ", index, channel, size))
            Dim answer As String = New StreamReader(stream).ReadLine()
            If answer Is Nothing Then Return -1
            value = answer
            Return 0
        Catch ex As IOException
            value = ex.Message
            Return -2
        End Try
    End Function

    ''' <summary>Closes the connection opened by TryLink.</summary>
    Private Sub ClsLink()
        If _link IsNot Nothing Then _link.Close()
        _link = Nothing
    End Sub
#End Region

    ''' <summary>Checks the parameters and writes the parameter file; AppState.UploadStatus is 0 when
    ''' the file is ready for the upload window, otherwise the failing step's code.</summary>
    Private Sub icoUpload_Click(ByVal sender As Object, ByVal e As EventArgs)
        InfoGrid.Rows.Clear()
        AppState.UploadStatus = ValidateAndCollect(0)
        If AppState.UploadStatus <> 0 Then Exit Sub
        If AppState.FileType = &H2 Then AssignOffsets(False)
        Dim lines As List(Of String) = BuildExportLines(False)
        AppState.UploadStatus = If(lines Is Nothing, -1, WriteExportFile(lines, False))
    End Sub
End Class
End Namespace
