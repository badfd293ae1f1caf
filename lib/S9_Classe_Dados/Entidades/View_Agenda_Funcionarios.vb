''' <summary>
''' Row of the table View_Agenda_Funcionarios: an employee who may see the record Ordem_Pai.
''' </summary>
Public Class View_Agenda_Funcionarios
    Inherits Detalhe_Seguranca_Funcionario
End Class
