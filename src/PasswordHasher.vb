Imports System.Security.Cryptography
Imports System.Text
Public Class PasswordHasher

    Public Shared Function HashPassword(password As String) As String
        Using sha256 As SHA256 = SHA256.Create()
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(password)
            Dim hash As Byte() = sha256.ComputeHash(bytes)
            Return Convert.ToBase64String(hash)
        End Using
    End Function

    Public Shared Function VerifyPassword(inputPassword As String, storedHash As String) As Boolean
        Dim inputHash = HashPassword(inputPassword)
        Return inputHash = storedHash
    End Function


End Class
