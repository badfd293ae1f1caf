Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of cheques deposited at a bank: the bank account the returned cheque comes back from is asked too
''' (a cheque is returned once its deposit is consolidated: Verifica_Consolidado).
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

End Class
