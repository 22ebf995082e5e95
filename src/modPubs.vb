Imports System.Data.SqlClient

''' <summary>
''' Keeps connection settings in an INI file beside the executable and uses them to open a SQL
''' Server connection that the module's query helpers share. _Connect reads the server, database,
''' user and shifted password through _ReadINI and _Decrypt, and replaces the shared connection on
''' each call. _GetData and _Execute call _Connect before running their SQL text. _Encrypt is the
''' inverse of _Decrypt, so a password stored with _Encrypt through _WriteINI is read back
''' correctly. A separate helper places a desktop shortcut through the Windows Script Host.
''' </summary>
Module modPubs
    Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" ( _
            ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) As Integer

    Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" ( _
        ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Resolved once when the module loads, and shared by every INI read and write.
    ''' </summary>
    Dim iniFile As String = Application.StartupPath & "\Settings.ini"
    ''' <summary>
    ''' A single connection shared by the query helpers, which _Connect closes and replaces.
    ''' </summary>
    Dim sqlCon As New SqlConnection
    Public Sub _WriteINI(ByVal Section As String, ByVal ParamName As String, ByVal ParamVal As String)
        WritePrivateProfileString(Section, ParamName, ParamVal, iniFile)
    End Sub

    Public Function _ReadINI(ByVal Section As String, ByVal ParamName As String) As String
        Dim retValue As String
        ' The 1024-character buffer receives the value, and a missing key yields the empty
        ' default.
        retValue = Space(1024)
        GetPrivateProfileString(Section, ParamName, "", retValue, Len(retValue), iniFile)
        ' Trim removes the unused padding, so leading and trailing spaces of a stored value are
        ' lost too.
        Return retValue.Trim().Replace(vbNullChar, "")
    End Function

    Public Function _Decrypt(ByVal Name As String) As String
        Dim retString As String = Nothing
        Dim tempString As String
        Dim nameLength As Long = Len(Name)
        For i As Int64 = 1 To nameLength
            ' Each character code is shifted down by the whole string length, so "def" (length 3)
            ' turns 'd' (100) into 97, 'a'.
            tempString = Asc(Mid(Name, i, 1))
            tempString = Chr(tempString - nameLength)
            retString = retString & tempString
        Next
        Return retString
    End Function
    Public Function _Encrypt(ByVal Name As String) As String
        Dim retString As String = Nothing
        Dim tempString As String
        Dim nameLength As Long = Len(Name)
        For i As Int64 = 1 To nameLength
            tempString = Asc(Mid(Name, i, 1))
            ' The shift is upward by the same length, so "abc" becomes "def" and _Decrypt restores
            ' it.
            tempString = Chr(tempString + nameLength)
            retString = retString & tempString
        Next
        Return retString
    End Function
    Public Function _Connect() As Boolean
        ' With no settings file, the shared connection is left untouched.
        If IO.File.Exists(iniFile) = False Then
            MsgBox("No Settings Found!", MsgBoxStyle.Critical, "Error!")
            Return False
        End If
        Try
            ' Closing an already closed connection does not throw, so the first call works.
            sqlCon.Close()
            sqlCon = New SqlConnection
            sqlCon.ConnectionString = "Server='" & _ReadINI("Settings", "Server") & "';Database=" & _ReadINI("Settings", "DBName") & _
            ";User Id=" & _ReadINI("Settings", "UID") & ";Password=" & _Decrypt(_ReadINI("Settings", "Password")) & "; Connection Timeout = 15;"
            sqlCon.Open()
            Return True
        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Connecting to Server!")
            Return False
        End Try
    End Function
    Public Function _GetData(ByVal sSQL As String) As DataTable
        _Connect()
        Dim dtData As New DataTable
        Try
            Using sqlDA As New SqlDataAdapter(sSQL, sqlCon)
                sqlDA.Fill(dtData)
            End Using
        Catch ex As Exception
            ' Rethrowing passes a fill failure to the caller, whereas _Execute reports failures
            ' itself.
            Throw
        End Try
        Return dtData

    End Function
    Public Function _Execute(ByVal sSQL As String) As Boolean
        _Connect()
        Try
            Using sqlCMD As New SqlCommand(sSQL, sqlCon)
                sqlCMD.ExecuteNonQuery()
            End Using

            Return True
        Catch ex As Exception
            ' A failure is shown to the user and reported as False rather than thrown.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error Getting Data!")
            Return False
        End Try
    End Function
    Public Sub _CreateShortcut(ByVal sShortcutName As String, ByVal ExePath As String, ByVal ExeDir As String)
        Dim WshShell As Object = CreateObject("WScript.Shell")
        Dim desktopPath As Object
        Dim objShortcut As Object
        desktopPath = WshShell.SpecialFolders("Desktop")
        objShortcut = WshShell.CreateShortcut(desktopPath & "\" & sShortcutName & ".lnk")
        ' Environment variables in the paths are expanded before they are stored in the shortcut.
        objShortcut.TargetPath = WshShell.ExpandEnvironmentStrings(ExePath)
        objShortcut.WorkingDirectory = WshShell.ExpandEnvironmentStrings(ExeDir)
        objShortcut.WindowStyle = 4
        objShortcut.Save()
    End Sub
End Module
