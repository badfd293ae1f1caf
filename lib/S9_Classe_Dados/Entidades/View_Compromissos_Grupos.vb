''' <summary>
''' Row of the table View_Compromissos_Grupos: a group of employees who may see the record Ordem_Pai.
''' </summary>
Public Class View_Compromissos_Grupos
    Inherits Detalhe_Seguranca_Grupo
End Class
