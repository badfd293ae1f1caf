Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>Payables of the branch due up to today and not paid (the payables notice).</summary>
Public Class Classe_Aviso_Contas_Pagar
    Inherits Classe_Aviso_Financeiro

    Protected Overrides Function Filtrar(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Pagar = Codigo(Pagar_Receber.Pagar)
        Return Contas.Where(Function(C) C.Pagar_Receber = Pagar)
    End Function

    Public ReadOnly Property Total_Contas_Pagar As Decimal
        Get
            Return Total
        End Get
    End Property

    Public Function Preencher_Contas_Pagar_Async(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos) As Task
        Return Atualizar_Aviso()
    End Function

    Public ReadOnly Property Lista_Contas_Pagar As IList
        Get
            Return Lista
        End Get
    End Property

End Class
