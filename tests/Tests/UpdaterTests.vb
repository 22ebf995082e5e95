' Serves Mark.exe and a data file of some hundred kB over FTP on 127.0.0.1:21 while the updater tests run.
Public Class FtpServerFixture
    Implements IDisposable
    ''' <summary>
    ''' Each fixture instance gets its own empty temp folder; _NewFolder is Shared, so it can be
    ''' called here in a field initializer.
    ''' </summary>
    Public ReadOnly sServed As String = UpdaterTests._NewFolder()
    Private prcServer As Process

    Public Sub New()
        IO.File.Copy(IO.Path.Combine(UpdaterTests.sBinDir, "Mark.exe"), IO.Path.Combine(sServed, "Mark.exe"))
        ' The data file is 300000 bytes, with indices 0 through 299999.
        Dim bData(299999) As Byte
        ' The fixed seed 7 gives the same bytes on every run. The test still compares against the
        ' served copy, so the content itself does not matter.
        Dim rndData As New Random(7)
        rndData.NextBytes(bData)
        IO.File.WriteAllBytes(IO.Path.Combine(sServed, "data.bin"), bData)
        ' pyftpdlib serves sServed on loopback port 21 with the account user/pass, the same host
        ' and credentials UpdatesFromFtpUpdt writes into ftp.updt.
        prcServer = Process.Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 21 -u user -P pass -d " & sServed)
        ' Polls up to 50 times with 200 ms pauses, about 10 seconds, until a connect succeeds. If
        ' it never does, the loop just ends and the tests fail later when they connect.
        For iTry As Integer = 1 To 50
            Try
                ' The probe connection is closed at once; only whether it opens matters.
                Using tcpProbe As New Net.Sockets.TcpClient("127.0.0.1", 21)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        prcServer.Kill()
        ' Waiting after Kill ensures the server process has ended before Dispose returns.
        prcServer.WaitForExit()
    End Sub
End Class

' Starts the built updater as users do, in a fresh folder, and answers its message boxes through xdotool.
Public Class UpdaterTests
    Implements IClassFixture(Of FtpServerFixture), IDisposable
    Public Shared ReadOnly sBinDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly ftpServer As FtpServerFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh app folder and home
    ''' folder.
    ''' </summary>
    Private ReadOnly sAppDir As String = _NewFolder()
    Private ReadOnly sHome As String = _NewFolder()
    Private prcUpdater As Process

    Public Sub New(ByVal fixture As FtpServerFixture)
        ftpServer = fixture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An updater still running, for example after a failed assertion, is killed so it does not
        ' outlive the test.
        If Not prcUpdater.HasExited Then prcUpdater.Kill()
    End Sub

    Public Shared Function _NewFolder() As String
        ' A GUID in "N" format (32 hex digits, no hyphens) gives a unique folder name under the
        ' temp path.
        Return IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function

    Private Sub _StartUpdater(ByVal ParamArray sFtpUpdt() As String)
        For Each sFile As String In IO.Directory.GetFiles(sBinDir)
            ' Copies every DLL and any file whose name starts with ElnoVo.exe, such as its
            ' .config. Mark.exe is not copied, so it reaches sAppDir only by download.
            If sFile.EndsWith(".dll") OrElse IO.Path.GetFileName(sFile).StartsWith("ElnoVo.exe") Then
                IO.File.Copy(sFile, IO.Path.Combine(sAppDir, IO.Path.GetFileName(sFile)))
            End If
        Next
        ' With no arguments, no ftp.updt is written. Otherwise each argument becomes one line:
        ' host, user, password, then the pipe-separated file list.
        If sFtpUpdt.Length > 0 Then IO.File.WriteAllLines(IO.Path.Combine(sAppDir, "ftp.updt"), sFtpUpdt)
        Dim psiUpdater As New ProcessStartInfo("mono", "ElnoVo.exe") With {.UseShellExecute = False, .WorkingDirectory = sAppDir}
        ' MONO_IOMAP=all makes Mono match file paths case-insensitively.
        psiUpdater.EnvironmentVariables("MONO_IOMAP") = "all"
        ' HOME is redirected to sHome, so the desktop folder resolved for the shortcut lies under
        ' it, where UpdatesFromFtpUpdt looks for Desktop/Mark.lnk.
        psiUpdater.EnvironmentVariables("HOME") = sHome
        prcUpdater = Process.Start(psiUpdater)
    End Sub

    Private Function _XDoTool(ByVal sArgs As String) As String
        ' timeout ends xdotool after 60 seconds. A --sync search for a window that never appears
        ' then fails the test instead of hanging it.
        Using prcTool As Process = Process.Start(New ProcessStartInfo("timeout", "60 xdotool " & sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim sOut As String = prcTool.StandardOutput.ReadToEnd()
            prcTool.WaitForExit()
            Assert.True(prcTool.ExitCode = 0, "xdotool " & sArgs & " failed")
            ' Only the first output line is kept; for a search, that is the first matching window
            ' id.
            Return sOut.Split(vbLf)(0)
        End Using
    End Function

    Private Sub _PressOK(ByVal sCaption As String)
        ' The anchored pattern ^caption$ matches only a window with exactly that title. The inner
        ' search waits for it, and the outer call sends Return to dismiss the message box.
        _XDoTool("key --window " & _XDoTool("search --sync --onlyvisible --name ""^" & sCaption & "$""") & " Return")
    End Sub

    Private Function _Path(ByVal sName As String) As String
        Return IO.Path.Combine(sAppDir, sName)
    End Function

    <Fact>
    Public Sub StartsAndEndsWithoutSettings()
        _StartUpdater()
        _XDoTool("search --sync --onlyvisible --name ""^E-Wallet System Updater$""")
        _PressOK("Error!")
        ' WaitForExit(30000) returns False if the updater is still running after 30 seconds.
        Assert.True(prcUpdater.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub UpdatesFromFtpUpdt()
        _StartUpdater("127.0.0.1", "user", "pass", "Mark.exe|data.bin")
        Assert.True(prcUpdater.WaitForExit(60000))
        For Each sFile As String In {"Mark.exe", "data.bin"}
            ' Each downloaded file must equal the served copy byte for byte.
            Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(ftpServer.sServed, sFile)), IO.File.ReadAllBytes(_Path(sFile)))
        Next
        Assert.False(IO.File.Exists(_Path("ftp.updt")))
        ' With the WshShell stub, Mark.lnk is plain text holding TargetPath, so it must contain
        ' "Mark.exe".
        Assert.Contains("Mark.exe", IO.File.ReadAllText(IO.Path.Combine(sHome, "Desktop", "Mark.lnk")))
        ' Polls up to 100 times 200 ms, 20 seconds, for Mark to write mark.txt into its working
        ' directory.
        For iTry As Integer = 1 To 100
            If IO.File.Exists(_Path("mark.txt")) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.True(IO.File.Exists(_Path("mark.txt")), "Mark.exe did not run")
    End Sub

    <Fact>
    Public Sub CancelsOnShortFtpUpdt()
        ' Only three lines are written, leaving out the file list line.
        _StartUpdater("127.0.0.1", "user", "pass")
        _PressOK("Update Cancel!")
        Assert.True(prcUpdater.WaitForExit(30000))
        ' The Update folder must exist, since GetFiles throws otherwise, and must hold no files.
        Assert.Empty(IO.Directory.GetFiles(_Path("Update")))
    End Sub

    <Fact>
    Public Sub ReportsWrongPassword()
        _StartUpdater("127.0.0.1", "user", "wrong", "Mark.exe|data.bin")
        _PressOK("Error Update!")
        ' Neither file may be present after the login error. The updater is not awaited here;
        ' Dispose kills it.
        Assert.False(IO.File.Exists(_Path("Mark.exe")) OrElse IO.File.Exists(_Path("data.bin")))
    End Sub
End Class
