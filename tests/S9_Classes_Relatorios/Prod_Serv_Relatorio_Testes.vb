Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Prod_Serv_Relatorio_Testes

    Private Shared Function Produto(Ordem As Integer, Nome As String, Classe As Integer, Optional Tipo As String = "", Optional Inativo As Boolean = False,
                                    Optional Cadastro As Date? = Nothing) As Prod_Serv
        Return New Prod_Serv With {.Ordem = Ordem, .Codigo = CStr(Ordem), .Codigo_Ordenacao = CStr(Ordem).PadLeft(5, "0"c), .Nome = Nome, .Ordem_Classe = Classe,
                                   .Tipo = Tipo, .Inativo = Inativo, .Data_Cadastro = Cadastro}
    End Function

    Private Shared ReadOnly Produtos As Prod_Serv() = {Produto(12, "ARAME", 3, Cadastro:=#2026-03-10#), Produto(2, "BROCA", 3, Cadastro:=#2025-01-05#),
                                                       Produto(3, "MONTAGEM", 3, Tipo:="V"), Produto(4, "COLA", 4), Produto(5, "DISCO", 3, Inativo:=True)}

    Private Shared Function Listar(Relatorio As Classe_Prod_Serv_Relatorio) As IEnumerable(Of String)
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 2, .Ordem_Tabela_Preco = 1, .Preco = 7.5D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 2, .Ordem_Tabela_Preco = 2, .Preco = 9D}}
        Relatorio.Detalhe_ProdServ_Classe.Desabilita_Buscas = True
        Relatorio.Detalhe_ProdServ_Classe.Valor_Salvar = 3
        Return Relatorio.Consultar(Produtos.AsQueryable(), Precos.AsQueryable(), New Prod_Serv_Fornecedores() {}.AsQueryable(),
                                   New View_Prod_Serv_Localizacoes() {}.AsQueryable(), New Localizacoes() {}.AsQueryable()).
                         Select(Function(L) L.Codigo & " " & L.Nome & " " & L.Preco.ToString("0.00", Globalization.CultureInfo.InvariantCulture))
    End Function

    <Fact>
    Public Sub Lista_Os_Produtos_Ativos_Da_Classe_Por_Codigo_Com_O_Preco_Da_Tabela()
        Dim Relatorio As New Classe_Prod_Serv_Relatorio With {.Prod_Serv = Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto, .Ordem = 2, .Imprimir_Preco = True, .Ordem_Tabela_Preco = 1}

        Assert.Equal({"2 BROCA 7.50", "12 ARAME 0.00"}, Listar(Relatorio))
    End Sub

    <Fact>
    Public Sub O_Periodo_De_Cadastro_So_Vale_Na_Impressao_Avancada()
        Dim Relatorio As New Classe_Prod_Serv_Relatorio With {.Prod_Serv = Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto, .Imprimir_Periodo = True,
                                                              .Data_Inicial = #2026-03-01#, .Data_Final = #2026-03-31#}

        Assert.Equal({"12 ARAME 0.00", "2 BROCA 0.00"}, Listar(Relatorio))
        Relatorio.Relatorio_Avancado = True
        Assert.Equal({"12 ARAME 0.00"}, Listar(Relatorio))
    End Sub

    <Fact>
    Public Sub Data_Final_Antes_Da_Inicial_Recusa_Nomeando_O_Campo()
        Dim Relatorio As New Classe_Prod_Serv_Relatorio With {.Relatorio_Avancado = True, .Imprimir_Periodo = True, .Data_Inicial = #2026-03-31#, .Data_Final = #2026-03-01#}

        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Relatorio.Pesquisar_Prod_Serv().GetAwaiter().GetResult())
        Assert.Equal("Data Final", Erro.Nome_Campo)
    End Sub

End Class
