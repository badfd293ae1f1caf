''' <summary>
''' Row of the table View_Agenda_Grupos: a group of employees who may see the record Ordem_Pai.
''' </summary>
Public Class View_Agenda_Grupos
    Inherits Detalhe_Seguranca_Grupo
End Class
