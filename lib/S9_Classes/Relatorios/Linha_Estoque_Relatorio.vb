''' <summary>A product of the stock report with its stock (the effected entries less exits), or a class with the stock of its products added up.</summary>
Public Class Linha_Estoque_Relatorio

    Public Property Ordem As Integer
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Classe As String
    Public Property Estoque As Decimal
    ''' <summary>The stock less what open reservations hold (shown with Mostrar_Estoque_Disponivel).</summary>
    Public Property Disponivel As Decimal

End Class
