Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>The collection steps of protested accounts still open (the protests not received notice).</summary>
Public Class Classe_Aviso_Protestos_Nao_Recebidos
    Inherits Classe_Aviso_Lista(Of View_Financeiro_Cobranca_Passos)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Abertas = Contexto_Pesquisa.Set(Of Financeiro_Contas)().Where(Function(C) C.Protestado AndAlso C.Situacao = Aberta).Select(Function(C) C.Ordem)
        Return Contexto_Pesquisa.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Abertas.Contains(P.Ordem_Conta)).OrderBy(Function(P) P.Data_Vencimento)
    End Function

End Class
