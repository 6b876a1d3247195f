' Produces and checks password hashes. HashPassword draws a random 16-byte salt, derives 32 bytes
' with PBKDF2, and returns the iteration count, salt and hash joined by colons. VerifyPassword
' splits a stored value, re-derives with that salt and count, and compares the Base64 strings.
' Values that do not split into exactly three parts are checked as plain SHA-256 instead.
Imports System.Security.Cryptography
Imports System.Text
Public Class PasswordHasher

    ' Salted PBKDF2 (HMAC-SHA256), stored as "iterations:salt:hash" with salt and hash in Base64.
    Private Const Iterations As Integer = 100000

    Public Shared Function HashPassword(password As String) As String
        ' New Byte(15) gives 16 bytes, because VB array bounds are inclusive.
        Dim salt As Byte() = New Byte(15) {}
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(salt)
        End Using
        Return Iterations & ":" & Convert.ToBase64String(salt) & ":" & DeriveHash(password, salt, Iterations)
    End Function

    Public Shared Function VerifyPassword(inputPassword As String, storedHash As String) As Boolean
        Dim parts As String() = storedHash.Split(":"c)
        If parts.Length = 3 Then
            ' Uses the stored count, not the constant, so changing Iterations does not break
            ' existing hashes. A non-numeric count or a malformed salt throws.
            Return DeriveHash(inputPassword, Convert.FromBase64String(parts(1)), CInt(parts(0))) = parts(2)
        End If
        ' A hash stored before salting: unsalted SHA-256 in Base64
        Using sha256 As SHA256 = SHA256.Create()
            Dim inputHash = Convert.ToBase64String(sha256.ComputeHash(Encoding.UTF8.GetBytes(inputPassword)))
            Return inputHash = storedHash
        End Using
    End Function

    Private Shared Function DeriveHash(password As String, salt As Byte(), rounds As Integer) As String
        Using pbkdf2 As New Rfc2898DeriveBytes(password, salt, rounds, HashAlgorithmName.SHA256)
            Return Convert.ToBase64String(pbkdf2.GetBytes(32))
        End Using
    End Function

End Class
