''' <summary>
''' Row of the table View_Anotacoes_Funcionarios: an employee who may see the record Ordem_Pai.
''' </summary>
Public Class View_Anotacoes_Funcionarios
    Inherits Detalhe_Seguranca_Funcionario
End Class
