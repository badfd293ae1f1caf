Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Credito_Transferencia_Testes

    <Fact>
    Public Sub Transferencia_Pede_Filiais_E_Clientes_E_Recusa_O_Mesmo_Cliente()
        Dim Transferencia As New Classe_Financeiro_Credito_Transferencia(Tipo_Tela_Lancamento_Credito.Cliente)
        Assert.False(Transferencia.Transferir())
        Assert.Equal("Informe a filial de origem do crédito.", Transferencia.Mensagem)

        For Each Detalhe As Detalhes_Sub_Tabela In {Transferencia.Detalhe_Filiais_Transferir_De, Transferencia.Detalhe_Filiais_Transferir_Para,
                             Transferencia.Detalhe_Cli_For_Transferir_De, Transferencia.Detalhe_Cli_For_Transferir_Para}
            Detalhe.Desabilita_Buscas = True
            Detalhe.Valor_Salvar = 4
        Next
        Assert.False(Transferencia.Transferir())
        Assert.Equal("O cliente de destino deve ser outro que o de origem.", Transferencia.Mensagem)
    End Sub

End Class
