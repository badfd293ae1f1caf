Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro_Correcao_Testes

    <Fact>
    Public Sub Correcao_So_Serve_A_Conta_Gravada_E_Nao_Cancelada()
        Dim Controlador As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Receber, Tela_De_Origem.Contas_A_Receber)
        Controlador.Linha = New Financeiro_Contas With {.Data_Emissao = New Date(2026, 4, 10), .Data_Vencimento = New Date(2026, 5, 10), .Valor_Total = 80D}
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = 5
        Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True
        Controlador.Detalhe_Plano_Contas3.Valor_Salvar = 5

        Controlador.Corrigir_Dados = True
        Assert.Equal("Conta", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Gravar_Linha()).Nome_Campo)

        Controlador.Linha.Ordem = 7
        Controlador.Linha.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Cancelada)
        Assert.Equal("Situação", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Gravar_Linha()).Nome_Campo)
        Assert.Equal(0D, Controlador.Linha.Valor_Base)
    End Sub

End Class
