''' <summary>
''' Row of the table View_Anotacoes_Grupos: a group of employees who may see the record Ordem_Pai.
''' </summary>
Public Class View_Anotacoes_Grupos
    Inherits Detalhe_Seguranca_Grupo
End Class
