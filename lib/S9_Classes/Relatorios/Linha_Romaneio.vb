''' <summary>A delivery of a sale as the delivery list (romaneio) prints it.</summary>
Public Class Linha_Romaneio

    Public Property Frete As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Endereco As String
    Public Property Bairro As String
    Public Property Cidade As String
    Public Property Situacao As String
    Public Property Valor As Decimal
    Public Property Valor_Frete As Decimal

End Class
