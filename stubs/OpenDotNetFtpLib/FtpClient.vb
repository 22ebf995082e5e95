' Stand-in for the OpenDotNetFtpLib FTP client: only what frmMain calls, downloading over a socket.
Public Enum TransmissionState
    Successful
    Failed
End Enum

Public Class DownloadProgressChangedLibArgs
    Inherits EventArgs
    Public Property Procent As Integer
    Public Property BytesReceived As Long
    Public Property TotalBytesReceived As Long
End Class

Public Class DownloadFileCompletedEventLibArgs
    Inherits EventArgs
    Public Property TransmissionState As TransmissionState
End Class

Public Class FtpClient
    Public Property Host As String
    Public Property Port As Integer = 21
    Public Property UsePassive As Boolean
    Public Property UserName As String
    Public Property Password As String

    Public Event DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedLibArgs)
    Public Event DownloadFileCompleted(ByVal sender As Object, ByVal e As DownloadFileCompletedEventLibArgs)

    Private rdrControl As IO.StreamReader
    Private wtrControl As IO.StreamWriter

    Public Sub Download(ByVal localDir As String, ByVal localFileName As String, ByVal remoteDir As String, ByVal remoteFileName As String)
        Try
            Using tcpControl As New Net.Sockets.TcpClient(Host, Port)
                rdrControl = New IO.StreamReader(tcpControl.GetStream(), Text.Encoding.ASCII)
                wtrControl = New IO.StreamWriter(tcpControl.GetStream(), Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                _Command(Nothing, "2")
                If _Command("USER " & UserName, "23").StartsWith("3") Then _Command("PASS " & Password, "2")
                _Command("TYPE I", "2")
                Dim lSize As Long = CLng(_Command("SIZE " & remoteDir & remoteFileName, "2").Substring(4))
                Dim tcpData As Net.Sockets.TcpClient = Nothing
                Dim lsnData As Net.Sockets.TcpListener = Nothing
                If UsePassive Then
                    Dim sAddr() As String = Text.RegularExpressions.Regex.Match(_Command("PASV", "2"), "\d+(,\d+){5}").Value.Split(",")
                    tcpData = New Net.Sockets.TcpClient(String.Join(".", sAddr, 0, 4), CInt(sAddr(4)) * 256 + CInt(sAddr(5)))
                Else
                    Dim ipLocal As Net.IPAddress = CType(tcpControl.Client.LocalEndPoint, Net.IPEndPoint).Address
                    lsnData = New Net.Sockets.TcpListener(ipLocal, 0)
                    lsnData.Start()
                    Dim iPort As Integer = CType(lsnData.LocalEndpoint, Net.IPEndPoint).Port
                    _Command("PORT " & ipLocal.ToString.Replace(".", ",") & "," & (iPort \ 256) & "," & (iPort Mod 256), "2")
                End If
                _Command("RETR " & remoteDir & remoteFileName, "1")
                If lsnData IsNot Nothing Then
                    tcpData = lsnData.AcceptTcpClient()
                    lsnData.Stop()
                End If
                Dim lReceived As Long = 0
                Dim buffer(8191) As Byte
                Using stmIn As IO.Stream = tcpData.GetStream(), stmOut As IO.FileStream = IO.File.Create(localDir & localFileName)
                    Dim iRead As Integer = stmIn.Read(buffer, 0, buffer.Length)
                    Do While iRead > 0
                        stmOut.Write(buffer, 0, iRead)
                        lReceived += iRead
                        RaiseEvent DownloadProgressChanged(Me, New DownloadProgressChangedLibArgs With { _
                            .Procent = If(lSize > 0, CInt(lReceived * 100 \ lSize), 100), .BytesReceived = lReceived, .TotalBytesReceived = lSize})
                        iRead = stmIn.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
                tcpData.Close()
                _Command(Nothing, "2")
                _Command("QUIT", "2")
            End Using
        Catch ex As Exception
            RaiseEvent DownloadFileCompleted(Me, New DownloadFileCompletedEventLibArgs With {.TransmissionState = TransmissionState.Failed})
            Throw
        End Try
        RaiseEvent DownloadFileCompleted(Me, New DownloadFileCompletedEventLibArgs With {.TransmissionState = TransmissionState.Successful})
    End Sub

    ' Sends a command (none: only reads) and returns the server's last reply line, which must begin with one of sExpected.
    Private Function _Command(ByVal sCommand As String, ByVal sExpected As String) As String
        If sCommand IsNot Nothing Then wtrControl.WriteLine(sCommand)
        Dim sReply As String = rdrControl.ReadLine()
        Do While sReply IsNot Nothing AndAlso (sReply.Length < 4 OrElse sReply(3) <> " "c)
            sReply = rdrControl.ReadLine()
        Loop
        If sReply Is Nothing OrElse Not sExpected.Contains(sReply(0)) Then
            Throw New Net.WebException(If(sReply, "Connection closed by " & Host))
        End If
        Return sReply
    End Function
End Class
