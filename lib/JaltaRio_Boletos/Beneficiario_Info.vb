''' <summary>Who receives the payment: the company, its account at the bank and its address.</summary>
Public Class Beneficiario_Info
    Public Property Banco_Tipo As Integer
    Public Property Carteira As String = ""
    Public Property Agencia As String = ""
    Public Property Conta As String = ""
    ''' <summary>The check digits of the agency, of the account and of both (one character each, as the bank gives them).</summary>
    Public Property Digito_Agencia As String = ""
    Public Property Digito_Conta As String = ""
    Public Property Digito_Agencia_Conta As String = ""
    ''' <summary>The beneficiary's code at the bank (goes into the barcode).</summary>
    Public Property Codigo As String = ""
    Public Property Nome As String = ""
    Public Property CIP_Valor As String = ""
    Public Property CIP_Exibir As Boolean
    Public Property Documento As String = ""
    Public Property Endereco_Logradouro As String = ""
    Public Property Bairro As String = ""
    Public Property Cidade As String = ""
    Public Property UF As String = ""
    Public Property Cep As String = ""
End Class
