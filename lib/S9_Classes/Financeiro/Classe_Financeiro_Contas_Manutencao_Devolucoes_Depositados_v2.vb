Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of cheques deposited at a bank: the bank account the returned cheque comes back from is asked too,
''' and a cheque can be returned only once its deposit has been matched with the bank's statement (consolidated).
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Devolucoes_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The checks of every return, then the bank account.</summary>
    Public Overrides Sub Valida_Dados_Devolucao()
        MyBase.Valida_Dados_Devolucao()
        If Ordem(Detalhe_Conta_Bancaria) = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
    End Sub

    ''' <summary>
    ''' The text of the cheques of Cheques whose deposit (their bank entry) is not consolidated yet, one a line;
    ''' empty when all of them may be returned.
    ''' </summary>
    Public Function Verifica_Consolidado(Cheques As IEnumerable(Of IFinanceiro_Contas)) As String
        Dim Ordens = Cheques.Select(Function(C) C.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
            Dim Lancamentos = Contas.Select(Function(C) C.Ordem_Lancamento_Bancario).ToList()
            Dim Consolidados = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().
                Where(Function(L) Lancamentos.Contains(L.Ordem) AndAlso L.Consolidado).Select(Function(L) L.Ordem).ToList()
            Return String.Join(vbCrLf, Contas.Where(Function(C) Not Consolidados.Contains(C.Ordem_Lancamento_Bancario)).
                Select(Function(C) "O depósito do cheque " & C.Cheque_Numero & " (conta " & C.Ordem & ") ainda não foi consolidado."))
        End Using
    End Function

End Class
