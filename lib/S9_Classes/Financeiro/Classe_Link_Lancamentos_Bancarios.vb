Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The bank entry shown from a link (its Linha, read by Acha1): found by its own key or through an account
''' (Financeiro_Contas.Ordem_Lancamento_Bancario) - the account itself, its parent, the account it relates to, or
''' the first of a renegotiated group with an entry. Retorna_Ordem_Financeiro_Pelo_Lancamento gives back the
''' account the entry made. Habilita_Botoes: the link's buttons to other links are enabled.
''' </summary>
Public Class Classe_Link_Lancamentos_Bancarios
    Inherits S9Classe_Dados(Of Financeiro_Contas_Bancarias_Lancamentos)

    Public Property Habilita_Botoes As Boolean = True

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The bank entry of the account Ordem_Conta (0 when it has none).</summary>
    Public Function Retorna_Ordem_Lancamento_Pelo_Financeiro(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Lancamento_Bancario).FirstOrDefault()
        End Using
    End Function

    ''' <summary>The bank entry of the first account of the renegotiated group Ordem_Grupo that has one.</summary>
    Public Function Retorna_Ordem_Lancamento_Pelo_Financeiro_Renegociado_Agrupado(Ordem_Grupo As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Renegociado_Agrupado = Ordem_Grupo AndAlso C.Ordem_Lancamento_Bancario <> 0).
                OrderBy(Function(C) C.Ordem).Select(Function(C) C.Ordem_Lancamento_Bancario).FirstOrDefault()
        End Using
    End Function

    ''' <summary>The bank entry of the parent of the account Ordem_Conta.</summary>
    Public Function Retorna_Ordem_Lancamento_Pelo_Financeiro_Ordem_Pai(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            Dim Pai = Contas.Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Pai).FirstOrDefault()
            Return Contas.Where(Function(C) C.Ordem = Pai).Select(Function(C) C.Ordem_Lancamento_Bancario).FirstOrDefault()
        End Using
    End Function

    ''' <summary>The bank entry of the account the account Ordem_Conta relates to (Ordem_Financeiro_Relacao).</summary>
    Public Function Retorna_Ordem_Lancamento_Pelo_Financeiro_Relacao(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            Dim Relacao = Contas.Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Financeiro_Relacao).FirstOrDefault()
            Return Contas.Where(Function(C) C.Ordem = Relacao).Select(Function(C) C.Ordem_Lancamento_Bancario).FirstOrDefault()
        End Using
    End Function

    ''' <summary>The account made by the bank entry Ordem_Lancamento (0 when none).</summary>
    Public Function Retorna_Ordem_Financeiro_Pelo_Lancamento(Ordem_Lancamento As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Lancamento_Bancario = Ordem_Lancamento AndAlso Ordem_Lancamento <> 0).
                OrderBy(Function(C) C.Ordem).Select(Function(C) C.Ordem).FirstOrDefault()
        End Using
    End Function

End Class
