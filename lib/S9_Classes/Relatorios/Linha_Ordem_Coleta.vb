''' <summary>A sale handed to the carrier as the collection order prints it.</summary>
Public Class Linha_Ordem_Coleta

    Public Property Frete As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cliente As String
    Public Property Cidade As String
    Public Property Peso As Decimal
    Public Property Valor As Decimal

End Class
