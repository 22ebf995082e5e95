' Stand-in for Windows Script Host's WScript.Shell: only what modPubs._CreateShortcut calls.
' A shortcut is saved as plain text holding its target and working directory.
<Runtime.InteropServices.ProgId("WScript.Shell")> _
Public Class WshShell
    Public Function SpecialFolders(ByVal sFolder As String) As String
        Return IO.Directory.CreateDirectory(Environment.GetFolderPath([Enum].Parse(GetType(Environment.SpecialFolder), sFolder))).FullName
    End Function

    Public Function ExpandEnvironmentStrings(ByVal sText As String) As String
        Return Environment.ExpandEnvironmentVariables(sText)
    End Function

    Public Function CreateShortcut(ByVal sPath As String) As WshShortcut
        Return New WshShortcut With {.FullName = sPath}
    End Function
End Class

Public Class WshShortcut
    Public Property FullName As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String
    Public Property WindowStyle As Integer

    Public Sub Save()
        IO.File.WriteAllText(FullName, "TargetPath=" & TargetPath & vbNewLine & "WorkingDirectory=" & WorkingDirectory & vbNewLine & "WindowStyle=" & WindowStyle & vbNewLine)
    End Sub
End Class
