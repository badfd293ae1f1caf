''' <summary>A CF-e issued (or the CF-e of a day or month summed up) as the report of the CF-e issued prints it.</summary>
Public Class Linha_CFe_Emitido

    Public Property Data As Date?
    Public Property Periodo As String
    Public Property Numero As String
    Public Property Serie As String
    Public Property Chave_Acesso As String
    Public Property Cliente As String
    Public Property Situacao As String
    Public Property Quantidade As Integer = 1
    Public Property Valor As Decimal

End Class
