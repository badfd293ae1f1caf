Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Permissoes_Formas_Recebimento_Testes

    <Fact>
    Public Sub Forma_De_Pagamento_So_Vale_Se_Todas_As_Tabelas_Da_Venda_Permitem()
        Dim Permissoes As New Permissoes_Formas_Recebimento With {.Validar = False, .Compra_Cheque = False}
        Assert.True(Permissoes.Permite(Tipos_Conta.Cheque))

        Permissoes.Transfere_Configuracoes_Tabela_Preco({New Tabelas_Preco, New Tabelas_Preco With {.Compra_Cheque_Pre = False, .Compra_Parcelado_Boleto = False}})
        Assert.True(Permissoes.Permite(Tipos_Conta.Cheque))
        Assert.False(Permissoes.Permite(Tipos_Conta.Cheque_Pre))
        Assert.False(Permissoes.Permite(Tipos_Conta.Boleto))
        Assert.True(Permissoes.Permite(Tipos_Conta.Carteira))
    End Sub

    <Fact>
    Public Sub Cheque_Que_O_Cliente_Nao_Pode_Usar_E_Recusado()
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber)
        Cheques.Detalhe_Banco.Desabilita_Buscas = True
        Cheques.Detalhe_Banco.Valor_Salvar = 7
        Cheques.Valor = 50D
        Cheques.Codigo_Cheque = "10"
        Cheques.Permissoes_Cli_For.Compra_Cheque = False

        Assert.Equal("Tipo", Assert.Throws(Of Campo_Incorreto)(Sub() Cheques.Adicionar_Cheque()).Nome_Campo)
        Assert.Empty(Cheques.Lista_Formas_Contas)
    End Sub

End Class
