Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Protects a password before it is stored (Windows data protection, bound to this machine).
''' Only the protecting direction is here.
''' </summary>
Public Module Extensoes_Criptografia_Shop8

    Public Function Criptografa_Texto2(Texto As String) As String
        If String.IsNullOrEmpty(Texto) Then Return ""
        Dim Protegido = ProtectedData.Protect(Encoding.UTF8.GetBytes(Texto), Nothing, DataProtectionScope.LocalMachine)
        Return Convert.ToBase64String(Protegido)
    End Function

End Module
