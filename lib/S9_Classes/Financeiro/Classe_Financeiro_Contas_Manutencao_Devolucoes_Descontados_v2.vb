Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of titles and cheques discounted or in custody at a bank: the bank is paid back for them (the
''' payment screen is opened with the bank as the supplier), so the bank (Fornecedor) is asked when the accounts
''' returned are more than one (one account brings its own custody/discount supplier).
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Devolucoes_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The checks of every return, then the bank when more than one account is returned.</summary>
    Public Overrides Sub Valida_Dados_Devolucao()
        MyBase.Valida_Dados_Devolucao()
        If Lista_Cheques.Count > 1 AndAlso Ordem(Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
    End Sub

End Class
