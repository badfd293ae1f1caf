Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Protects a password before it is stored, and opens it again where it is needed (a login check, an e-mail server's
''' login). The key is the program's own, the same on every computer, so a password stored on one computer is read on
''' any other; each text gets its own starting vector, kept before the protected bytes.
''' </summary>
Public Module Extensoes_Criptografia_Shop8

    Private ReadOnly Chave As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("Criptografa_Texto2"))

    Public Function Criptografa_Texto2(Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then Return ""
        Using Cifra = Aes.Create()
            Cifra.Key = Chave
            Cifra.GenerateIV()
            Using Cifrador = Cifra.CreateEncryptor()
                Dim Dados = Encoding.UTF8.GetBytes(Texto)
                Return Convert.ToBase64String(Cifra.IV.Concat(Cifrador.TransformFinalBlock(Dados, 0, Dados.Length)).ToArray())
            End Using
        End Using
    End Function

    ''' <summary>The text Criptografa_Texto2 protected ("" for an empty one).</summary>
    Public Function Descriptografa_Texto2(Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then Return ""
        Dim Dados = Convert.FromBase64String(Texto)
        Using Cifra = Aes.Create()
            Cifra.Key = Chave
            Cifra.IV = Dados.Take(Cifra.BlockSize \ 8).ToArray()
            Using Decifrador = Cifra.CreateDecryptor()
                Return Encoding.UTF8.GetString(Decifrador.TransformFinalBlock(Dados, Cifra.IV.Length, Dados.Length - Cifra.IV.Length))
            End Using
        End Using
    End Function

End Module
