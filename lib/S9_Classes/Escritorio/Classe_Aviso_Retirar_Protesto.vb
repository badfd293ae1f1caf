Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The collection steps of protested accounts already paid, whose titles must be withdrawn from protest (the
''' withdraw from protest notice).
''' </summary>
Public Class Classe_Aviso_Retirar_Protesto
    Inherits Classe_Aviso_Lista(Of View_Financeiro_Cobranca_Passos)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Pagas = Contexto_Pesquisa.Set(Of Financeiro_Contas)().Where(Function(C) C.Protestado AndAlso C.Situacao <> Aberta AndAlso C.Data_Pagamento.HasValue).Select(Function(C) C.Ordem)
        Return Contexto_Pesquisa.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Pagas.Contains(P.Ordem_Conta)).OrderBy(Function(P) P.Data_Vencimento)
    End Function

End Class
