''' <summary>
''' Row of the table View_A_Fazer_Funcionarios: an employee who may see the record Ordem_Pai.
''' </summary>
Public Class View_A_Fazer_Funcionarios
    Inherits Detalhe_Seguranca_Funcionario
End Class
