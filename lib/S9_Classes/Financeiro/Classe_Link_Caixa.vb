Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settlement shown from a link (its Linha, read by Acha1: what came in money, account book, vouchers, bank
''' account, credit, the change, the register, branch and cashier), found through an account it settled or made,
''' or through the account of a bank entry.
''' </summary>
Public Class Classe_Link_Caixa
    Inherits S9Classe_Dados(Of Financeiro_Formas_Recebimento_Pagamento_v2)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The settlement that settled the account Ordem_Conta, or else the one that made it (0 when neither).</summary>
    Public Function Retorna_Caixa_Financeiro(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conta = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).
                Select(Function(C) New With {C.Ordem_Formas_Recebimento_Pagamento, C.Ordem_Formas_Recebimento_Pagamento_Origem}).FirstOrDefault()
            If Conta Is Nothing Then Return 0
            Return If(Conta.Ordem_Formas_Recebimento_Pagamento <> 0, Conta.Ordem_Formas_Recebimento_Pagamento, Conta.Ordem_Formas_Recebimento_Pagamento_Origem)
        End Using
    End Function

    ''' <summary>The settlement of the account the bank entry Ordem_Lancamento made.</summary>
    Public Function Retorna_Caixa_Lancamento(Ordem_Lancamento As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conta = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Lancamento_Bancario = Ordem_Lancamento AndAlso Ordem_Lancamento <> 0).
                OrderBy(Function(C) C.Ordem).Select(Function(C) C.Ordem).FirstOrDefault()
            Return If(Conta = 0, 0, Retorna_Caixa_Financeiro(Conta))
        End Using
    End Function

End Class
