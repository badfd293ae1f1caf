Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>Receivables of the branch due up to today and not received (the receivables notice).</summary>
Public Class Classe_Aviso_Contas_Receber
    Inherits Classe_Aviso_Financeiro

    Protected Overrides Function Filtrar(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Codigo(Pagar_Receber.Receber)
        Return Contas.Where(Function(C) C.Pagar_Receber = Receber)
    End Function

    Public ReadOnly Property Total_Parcelas_Receber As Decimal
        Get
            Return Total
        End Get
    End Property

    Public Function Preencher_Contas_Receber_Async(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos) As Task
        Return Atualizar_Aviso()
    End Function

    Public ReadOnly Property Lista_Contas_Receber As IList
        Get
            Return Lista
        End Get
    End Property

End Class
