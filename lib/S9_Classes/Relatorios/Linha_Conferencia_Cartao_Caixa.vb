''' <summary>A card slip or cheque held by a cash register, in the check of the register: the group it is printed under (the card administrator, or the cheques) and its data.</summary>
Public Class Linha_Conferencia_Cartao_Caixa

    Public Property Grupo As String
    Public Property Tipo As String
    Public Property Cliente As String
    Public Property Numero As String
    Public Property Data_Emissao As Date?
    Public Property Data_Vencimento As Date?
    Public Property Valor_Taxa As Decimal
    Public Property Valor_Total As Decimal

End Class
