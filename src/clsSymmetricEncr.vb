Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Security.Cryptography

''' <summary>
''' Symmetric encryption of the settings file with the cipher that AlgorithmName names. Where the
''' caller passes no key or IV, both are derived from the password and gSalt; a key size of 0
''' takes the algorithm's default.
''' </summary>
Friend Class clsSymmetricEncr
    Friend Shared AlgorithmName As String
    Friend Shared gSalt As String

    Private Shared Function createAlgorithm(ByVal bKey As Byte(), ByVal ssPassword As SecureString, ByVal bIV As Byte(), ByVal iKeySize As Integer) As SymmetricAlgorithm
        Dim alg As SymmetricAlgorithm = SymmetricAlgorithm.Create(AlgorithmName)
        If iKeySize > 0 Then alg.KeySize = iKeySize
        Dim derived As New Rfc2898DeriveBytes(New NetworkCredential("", ssPassword).Password, Text.Encoding.UTF8.GetBytes(gSalt))
        alg.Key = If(bKey, derived.GetBytes(alg.KeySize \ 8))
        alg.IV = If(bIV, derived.GetBytes(alg.BlockSize \ 8))
        Return alg
    End Function

    Friend Shared Function EncryptString2(ByVal msClear As MemoryStream, ByVal bKey As Byte(), ByVal ssPassword As SecureString, ByVal iKeySize As Integer) As Byte()
        Using alg As SymmetricAlgorithm = createAlgorithm(bKey, ssPassword, Nothing, iKeySize)
            Dim bClear As Byte() = msClear.GetBuffer()
            Return alg.CreateEncryptor().TransformFinalBlock(bClear, 0, bClear.Length)
        End Using
    End Function

    Friend Shared Function DecryptString2(ByVal bCipher As Byte(), ByVal bKey As Byte(), ByVal ssPassword As SecureString, ByVal bIV As Byte(), ByVal iKeySize As Integer) As MemoryStream
        Using alg As SymmetricAlgorithm = createAlgorithm(bKey, ssPassword, bIV, iKeySize)
            Dim bClear As Byte() = alg.CreateDecryptor().TransformFinalBlock(bCipher, 0, bCipher.Length)
            Return New MemoryStream(bClear, 0, bClear.Length, True, True)
        End Using
    End Function
End Class
