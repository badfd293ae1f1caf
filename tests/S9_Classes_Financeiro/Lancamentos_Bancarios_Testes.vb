Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Lancamentos_Bancarios_Testes

    Private Shared Function Filtro() As Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtros_Lancamentos
        Return New Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtros_Lancamentos With {.Tipo_Acao = 1}
    End Function

    <Fact>
    Public Sub Filtro_Marcado_Sem_Valor_E_Recusado()
        Dim Controlador As New Classe_Financeiro_Contas_Bancarias_Lancamentos_V2 With {.Filtro = Filtro()}
        Controlador.Valida_Pesquisa()

        Controlador.Filtro.Usar_Data_Emissao = True
        Assert.Equal("Data Emissão", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Valida_Pesquisa()).Nome_Campo)
        Controlador.Filtro.Data_Emissao_Inicial = New Date(2026, 5, 10)
        Controlador.Filtro.Data_Emissao_Final = New Date(2026, 5, 1)
        Assert.Equal("Data Emissão Final", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Valida_Pesquisa()).Nome_Campo)
        Controlador.Filtro.Data_Emissao_Final = New Date(2026, 5, 31)
        Controlador.Filtro.Usar_Descricao = True
        Assert.Equal("Descrição", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Valida_Pesquisa()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Pesquisa_Separa_Adicoes_Retiradas_Valor_E_Descricao()
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
        Dim Lancamentos = {
            New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 1, .Credito_Debito = Credito, .Valor = 100, .Descricao = "Depósito loja", .Data_Emissao = New Date(2026, 5, 2)},
            New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 2, .Credito_Debito = Credito, .Valor = 40, .Descricao = "TED cliente", .Data_Emissao = New Date(2026, 5, 3)},
            New View_Financeiro_Contas_Bancarias_Lancamentos With {.Ordem = 3, .Credito_Debito = Debito, .Valor = 300, .Descricao = "Tarifa", .Data_Emissao = New Date(2026, 5, 4)}}.AsQueryable()

        Dim Adicoes = Filtro()
        Assert.Equal({2, 1}, Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtrar(Lancamentos, Adicoes).Select(Function(L) L.Ordem).ToArray())

        Dim Retiradas = Filtro()
        Retiradas.Tipo_Acao = 2
        Assert.Equal({3}, Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtrar(Lancamentos, Retiradas).Select(Function(L) L.Ordem).ToArray())

        Dim Valor = Filtro()
        Valor.Usar_Valor = True
        Valor.Valor = 50
        Valor.Comparacao_Valor = Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Comparacoes_Valor.Maior_Ou_Igual
        Assert.Equal({1}, Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtrar(Lancamentos, Valor).Select(Function(L) L.Ordem).ToArray())

        Dim Texto = Filtro()
        Texto.Tipo_Acao = 0
        Texto.Usar_Descricao = True
        Texto.Descricao = "TED"
        Assert.Equal({2}, Classe_Financeiro_Contas_Bancarias_Lancamentos_V2.Filtrar(Lancamentos, Texto).Select(Function(L) L.Ordem).ToArray())
    End Sub

End Class
