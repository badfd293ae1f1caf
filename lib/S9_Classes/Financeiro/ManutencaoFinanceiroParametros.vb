''' <summary>What ManutencaoFinanceiro.AtribuirResponsavelPassoCobrancaAsync is given: the collection step (its ID) and the employee.</summary>
Public Class ManutencaoFinanceiroParametros
    Public Property Passo_Cobranca_Entity As Integer
    Public Property Funcionario_Entity As Integer
End Class
