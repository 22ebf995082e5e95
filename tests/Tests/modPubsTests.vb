''' <summary>
''' Checks that modPubs._Decrypt undoes _Encrypt, and that encrypting actually changes the sample
''' password.
''' </summary>
Public Class modPubsTests
    <Fact>
    Public Sub DecryptUndoesEncrypt()
        Dim sPassword As String = "Pa55-W0rd"
        Dim sEncrypted As String = ElnoVo.modPubs._Encrypt(sPassword)
        Assert.NotEqual(sPassword, sEncrypted)
        Assert.Equal(sPassword, ElnoVo.modPubs._Decrypt(sEncrypted))
    End Sub
End Class
