' Stand-in for the licence file's cipher, which is not part of this code base.
' It never decrypts (DecryptData always answers "Bad Data") and EncryptData makes nothing usable.
Public Class clsEncryption
    Public Sub New(ByVal key As String)
    End Sub

    Public Function EncryptData(ByVal plaintext As String) As String
        Return ""
    End Function

    Public Function DecryptData(ByVal encryptedtext As String) As String
        Return "Bad Data"
    End Function
End Class
