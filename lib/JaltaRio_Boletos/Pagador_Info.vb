''' <summary>Who pays the slip, and its guarantor.</summary>
Public Class Pagador_Info
    Public Property Nome As String = ""
    Public Property Documento As String = ""
    Public Property Endereco_Logradouro As String = ""
    Public Property Bairro As String = ""
    Public Property Cidade As String = ""
    Public Property UF As String = ""
    Public Property Cep As String = ""
    Public Property Avalista As String = ""
End Class
