' Stand-in for System.Security.Cryptography.ProtectedMemory, which Mono does not support: it
' encrypts a buffer in place (length a multiple of 16) with AES, ECB and no padding, keyed by the
' scope, the user name and the machine name.
Imports System.Security.Cryptography

Friend Class ProtectedMemory
    Friend Shared Sub Protect(ByVal userData As Byte(), ByVal scope As MemoryProtectionScope)
        transform(userData, scope, True)
    End Sub

    Friend Shared Sub Unprotect(ByVal encryptedData As Byte(), ByVal scope As MemoryProtectionScope)
        transform(encryptedData, scope, False)
    End Sub

    Private Shared Sub transform(ByVal data As Byte(), ByVal scope As MemoryProtectionScope, ByVal bEncrypt As Boolean)
        Using aes As Aes = Aes.Create(), sha As SHA256 = SHA256.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.None
            aes.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(scope.ToString() & Environment.UserName & Environment.MachineName))
            Dim transformer As ICryptoTransform = If(bEncrypt, aes.CreateEncryptor(), aes.CreateDecryptor())
            Dim result As Byte() = transformer.TransformFinalBlock(data, 0, data.Length)
            Buffer.BlockCopy(result, 0, data, 0, data.Length)
        End Using
    End Sub
End Class
