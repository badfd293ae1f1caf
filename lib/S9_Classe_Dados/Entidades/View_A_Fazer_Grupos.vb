''' <summary>
''' Row of the table View_A_Fazer_Grupos: a group of employees who may see the record Ordem_Pai.
''' </summary>
Public Class View_A_Fazer_Grupos
    Inherits Detalhe_Seguranca_Grupo
End Class
