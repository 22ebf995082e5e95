Imports OpenDotNetFtpLib

Public Class frmMain
    ''' <summary>
    ''' Local settings file path. When the file exists at startup it is used instead of the
    ''' database, and it is deleted once the download worker finishes, whatever the outcome.
    ''' </summary>
    Dim sSettingsFile As String
    Dim sFileToDownload As String
    Dim sDownloadPath As String
    Dim sServer As String
    Dim sUsername As String
    Dim sPassword As String
    Dim iMaxValue As Integer
    ''' <summary>
    ''' The handlers below store text in sTrfStat and sDoneStat, and the UI handlers read those
    ''' fields later.
    ''' </summary>
    Dim WithEvents ftp As New OpenDotNetFtpLib.FtpClient
    Dim sTrfStat As String
    Dim sDoneStat As String

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For example, a StartupPath of C:\App gives the settings file C:\App\ftp.updt and the
        ' download folder C:\App\Update\.
        Me.sSettingsFile = Application.StartupPath & "\ftp.updt"
        Me.sDownloadPath = Application.StartupPath
        If Not sDownloadPath.EndsWith("\") Then
            Me.sDownloadPath &= "\"
        End If
        Me.sDownloadPath &= "Update\"
        If Not IO.Directory.Exists(Me.sDownloadPath) Then
            IO.Directory.CreateDirectory(Me.sDownloadPath)
        End If
    End Sub

    ''' <summary>
    ''' Sets the status text that RunWorkerCompleted shows first. Any state other than Successful or
    ''' Failed leaves the previous text.
    ''' </summary>
    Private Sub ftp_DownloadFileCompleted(ByVal sender As Object, ByVal e As OpenDotNetFtpLib.DownloadFileCompletedEventLibArgs) Handles ftp.DownloadFileCompleted
        If e.TransmissionState = OpenDotNetFtpLib.TransmissionState.Successful Then
            Me.sDoneStat = "Success..."
        ElseIf e.TransmissionState = OpenDotNetFtpLib.TransmissionState.Failed Then
            Me.sDoneStat = "Failed..."
        End If
    End Sub

    Private Sub ftp_DownloadProgressChanged(ByVal sender As Object, ByVal e As OpenDotNetFtpLib.DownloadProgressChangedLibArgs) Handles ftp.DownloadProgressChanged
        ' ReportProgress passes the percentage to bwDownload_ProgressChanged, which updates the
        ' progress bar and labels.
        bwDownload.ReportProgress(e.Procent)
        sTrfStat = "Received: " & e.BytesReceived & " of " & e.TotalBytesReceived
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. An empty e.Result means every file downloaded; any other value is
    ''' the error text that RunWorkerCompleted shows.
    ''' </summary>
    Private Sub bwDownload_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwDownload.DoWork
        Try
            ftp.Host = sServer
            ftp.Port = 21
            ftp.UsePassive = True
            ftp.UserName = sUsername
            ftp.Password = sPassword
            ' The file list is pipe-separated. For example, "app.exe|lib.dll" downloads both files
            ' from the server root "/" into the Update folder under the same names.
            Dim strArr() As String = sFileToDownload.Split("|")
            e.Result = ""
            For Each strFile In strArr
                Try
                    ftp.Download(sDownloadPath, strFile, "/", strFile)
                Catch ex As Exception
                    ' Errors are collected per file, so one failed file does not stop the others
                    ' from downloading.
                    e.Result &= (ex.Message & vbNewLine)
                End Try
            Next
        Catch ex As Exception
            ' Errors raised outside the loop replace any per-file messages collected so far.
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub bwDownload_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwDownload.ProgressChanged
        pgbDownload.Value = e.ProgressPercentage
        lblTrfStat.Text = sTrfStat
        lblPercent.Text = e.ProgressPercentage & " %"
    End Sub

    Private Sub bwDownload_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwDownload.RunWorkerCompleted
        lblStatus.Text = sDoneStat
        ' The settings file is removed on both success and failure, so the next run reads the
        ' settings from the database.
        If IO.File.Exists(Me.sSettingsFile) Then
            IO.File.Delete(Me.sSettingsFile)
        End If
        If e.Result = "" Then
            ' Removes the trailing "Update\" (7 characters) to get the application folder. For
            ' example, C:\App\Update\ becomes C:\App\.
            Dim sUpdtPath As String = Me.sDownloadPath.Remove(Me.sDownloadPath.Length - 7, 7)
            Dim sExe As String = sFileToDownload.Split("|")(0)
            lblStatus.Text = "Moving files..."
            ' Copies every file in the Update folder, including any left from earlier runs, over
            ' the files in the application folder.
            For Each sFileG As String In IO.Directory.GetFiles(sDownloadPath)
                IO.File.Copy(sFileG, sUpdtPath & (My.Computer.FileSystem.GetFileInfo(sFileG)).Name, True)
            Next
            modPubs._CreateShortcut(sExe.Remove(sExe.Length - 4, 4), sUpdtPath & sExe, sUpdtPath)
            ' Starts the updated program, then closes this updater.
            Diagnostics.Process.Start(sUpdtPath & sExe)
            Application.Exit()
        Else
            MsgBox("Error: " & e.Result & vbNewLine & "Please call IT personel. Thank you!", MsgBoxStyle.Critical, "Error Update!")
        End If
    End Sub

    Private Sub tmrLoad_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrLoad.Tick
        ' Stopped first so the tick acts only once.
        tmrLoad.Stop()
        ' A local settings file takes priority over the database settings.
        If IO.File.Exists(Me.sSettingsFile) Then
            FTPDownloadFile()
        Else
            lblStatus.Text = "Connecting to server..."
            ' If the database connection fails, the updater closes without a message.
            If modPubs._Connect() Then
                Me.sServer = ""
                Me.sUsername = ""
                Me.sPassword = ""
                Me.sFileToDownload = ""
                Try
                    ' Only the first row of tblSysUpdate is read. Its Server, UserN, PassW and
                    ' FilesToDL columns supply the connection settings and the file list.
                    Dim dt As System.Data.DataTable = modPubs._GetData("Select TOP 1 * FROM tblSysUpdate")
                    If dt.Rows.Count = 1 Then
                        Me.sServer = dt.Rows(0)("Server").ToString.Trim
                        Me.sUsername = dt.Rows(0)("UserN").ToString.Trim
                        Me.sPassword = dt.Rows(0)("PassW").ToString.Trim
                        Me.sFileToDownload = dt.Rows(0)("FilesToDL").ToString.Trim
                    Else
                        MsgBox("Error getting settings file!", MsgBoxStyle.Critical, "Update Cancel!")
                        Application.Exit()
                        Exit Sub
                    End If
                    dt = Nothing
                Catch ex As Exception
                    MsgBox("Error: " & ex.Message & vbNewLine & "Error getting settings file!", MsgBoxStyle.Critical, "Update Cancel!")
                    Application.Exit()
                    Exit Sub
                End Try
                ' The password may be empty, but the server, user name and file list are all
                ' required.
                If (Not Me.sServer = "") And (Not Me.sUsername = "") And (Not Me.sFileToDownload = "") Then
                    bwDownload.RunWorkerAsync()
                Else
                    MsgBox("Error getting settings file!", MsgBoxStyle.Critical, "Update Cancel!")
                    Application.Exit()
                End If
            Else
                Application.Exit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads four lines in order: server, user name, password and file list. If a line is missing,
    ''' ReadLine returns Nothing and Trim throws, which lands in the Catch and exits.
    ''' </summary>
    Private Sub FTPDownloadFile()
        Me.sServer = ""
        Me.sUsername = ""
        Me.sPassword = ""
        Me.sFileToDownload = ""
        Dim reader As IO.StreamReader = IO.File.OpenText(Me.sSettingsFile)
        Try
            Me.sServer = reader.ReadLine.Trim
            Me.sUsername = reader.ReadLine.Trim
            Me.sPassword = reader.ReadLine.Trim
            Me.sFileToDownload = reader.ReadLine.Trim
        Catch ex As Exception
            reader.Close()
            MsgBox("Error getting settings file!", MsgBoxStyle.Critical, "Update Cancel!")
            Application.Exit()
            Exit Sub
        End Try
        reader.Close()
        reader = Nothing
        If (Not Me.sServer = "") And (Not Me.sUsername = "") And (Not Me.sFileToDownload = "") Then
            lblStatus.Text = "Downloading..."
            bwDownload.RunWorkerAsync()
        Else
            MsgBox("Error getting settings file!", MsgBoxStyle.Critical, "Update Cancel!")
            Application.Exit()
        End If
    End Sub

End Class
