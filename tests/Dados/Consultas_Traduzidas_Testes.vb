Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

''' <summary>
''' Queries of the registers, the stock count, the documents and the reports, run through their controllers with no
''' server (Sem_Servidor): Entity Framework translates each for SQL Server, on the tables and columns of the schema.
''' </summary>
Public Class Consultas_Traduzidas_Testes

    ''' <summary>Runs Acao as the employee 2 of the branch 3 on the server "sem_servidor"; gives the SQL it sent.</summary>
    Friend Shared Function Comandos(Acao As Action) As List(Of String)
        Return Servidor(Acao).Comandos
    End Function

    ''' <summary>
    ''' Runs Acao as Comandos does, the reads of the tables of Linhas answered with their rows; gives the server with what
    ''' it was sent.
    ''' </summary>
    Friend Shared Function Servidor(Acao As Action, Optional Linhas As Dictionary(Of String, List(Of Dictionary(Of String, Object))) = Nothing) As Sem_Servidor
        Dim Conexao = Ambiente.Banco_Dados.Conexao_Shop9, Filial = Ambiente.Filial_Atual.Instancia, Usuario = Ambiente.Usuario_Atual.Instancia
        Using Servidor_Usado As New Sem_Servidor
            For Each Tabela In If(Linhas, New Dictionary(Of String, List(Of Dictionary(Of String, Object))))
                Servidor_Usado.Linhas.Add(Tabela.Key, Tabela.Value)
            Next
            Try
                Ambiente.Banco_Dados.Conexao_Shop9 = Sem_Servidor.Conexao
                Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3}
                Ambiente.Usuario_Atual.Instancia = New Funcionarios With {.Ordem = 2}
                Acao()
            Finally
                Ambiente.Banco_Dados.Conexao_Shop9 = Conexao
                Ambiente.Filial_Atual.Instancia = Filial
                Ambiente.Usuario_Atual.Instancia = Usuario
            End Try
            Return Servidor_Usado
        End Using
    End Function

    <Fact>
    Public Sub Saldo_Do_Fluxo_E_Documentos_Vencidos_Leem_Colunas_Gravadas()
        Dim Saldo = Comandos(Sub()
                                 Dim Fluxo As New Classe_Fluxo_Caixa_Relatorio With {.Data_Inicial = #1/10/2026#}
                                 Fluxo.Pesquisa_Saldo()
                             End Sub)
        Dim Vencidos = Comandos(Sub() Call New Classe_Aviso_Documentos_Vencidos().Atualizar_Aviso().Wait())
        Dim Busca = Comandos(Sub()
                                 Dim Documentos As New Classe_Documentos
                                 Documentos.Controlador_Filtro.Tipo_Vencidas = True
                                 Documentos.Pesquisar("")
                             End Sub)

        Assert.Contains("FROM [dbo].[Financeiro_Contas_Bancarias_Lancamentos]", Assert.Single(Saldo))
        Assert.Contains("[Data_Alterar] <", Assert.Single(Vencidos))
        Assert.Contains("[Data_Alterar] <", Assert.Single(Busca, Function(C) C.Contains("[View_Documentos]")))
    End Sub

    <Fact>
    Public Sub Fornecedores_E_Clientes_Do_Produto_Sao_Lidos_Da_Tabela_Cli_For()
        Dim Fornecedores = Comandos(Sub() Assert.Empty(New Classe_ProdServ_Fornecedores(5).Lista_Fornecedores))
        Dim Consignacoes = Comandos(Sub() Call New Classe_ProdServ_Detalhe_Estoque().Pesquisar_Consignacoes(3, Enumerador.Tipos_Operacao.Vendas, 5, 0, 0, 0))

        Assert.Contains("[dbo].[Cli_For]", Assert.Single(Fornecedores))
        ' The items of the product, the branches and their customers.
        Assert.Equal(3, Consignacoes.Count)
    End Sub

    <Fact>
    Public Sub Consultas_Da_Filial_Atual_Comparam_A_Sua_Chave()
        Dim Lidas = Comandos(Sub()
                                 Dim Contagem As New Classe_Contagem_Estoque
                                 Contagem.Pesquisar("")
                                 Contagem.Busca_Descricao_Repetida("Geral")
                                 Call New Classe_ProdServ().Buscar_Preco(5, 1, True)
                                 Call New Classe_ProdServ_Ultimas_Movimentacoes(New Prod_Serv With {.Ordem = 5}).Pesquisar("")
                                 Dim Filtro As New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For") With {.Somente_Filial_Atual = True}
                                 Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
                                     Classe_Cli_For.Filtrar(Contexto.Set(Of Cli_For)(), "", Filtro).ToList()
                                 End Using
                             End Sub)

        ' The count's search and repeated description, the promotion's price, the last movements, the customers.
        Assert.Equal(5, Lidas.Where(Function(C) Text.RegularExpressions.Regex.IsMatch(C, "\[Ordem_Filial1?\] = @p__linq__")).Count())
    End Sub

    <Fact>
    Public Sub Marcas_De_Sim_Ou_Nao_Sao_Comparadas_Como_Bit()
        Dim Resultado = Comandos(Sub()
                                     Dim Demonstrativo As New Classe_Demonstrativo_Resultado_Relatorio With {.DataI = #1/1/2026#, .DataF = #1/31/2026#}
                                     Demonstrativo.Pesquisar_Resultados()
                                 End Sub)
        Dim Telas As New List(Of String)
        Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
            ' The own-sales check of the sale found by number and the simple exchange's operation check.
            Telas.Add(Contexto.Set(Of Movimento)().Where(Function(M) M.Ordem = 1 And Not M.Apagado And Not M.Invalido).ToString())
            Telas.Add(Contexto.Set(Of Operacoes)().Where(Function(O) O.Ordem = 1 AndAlso O.Importa_XML).ToString())
        End Using

        Assert.Contains(Resultado, Function(C) C.Contains("[Apagado] <> 1"))
        Assert.Contains(Resultado, Function(C) C.Contains("[Nao_Mostrar_Relatorio] <> 1"))
        Assert.Contains("[Invalido] <> 1", Telas(0))
        Assert.Contains("[Importa_XML] = 1", Telas(1))
    End Sub

    <Fact>
    Public Sub Buscas_Dos_Cadastros_Financeiros_Da_Informacao_Do_Produto_E_Do_Preco_Completo_Traduzem()
        Dim Cadastros = Comandos(Sub()
                                     For Each Cadastro As IClasse_Dados_Busca_Simples In New Object() {New Classe_Caixas, New Classe_Administradora_Cartoes, New Classe_Centro_Custo,
                                         New Classe_Contas_Bancarias, New Classe_Plano_Contas1, New Classe_Plano_Contas2, New Classe_Plano_Contas3}
                                         Cadastro.Pesquisar("1")
                                     Next
                                 End Sub)
        Dim Informacao = Comandos(Sub() Assert.Empty(New Classe_Info_Prod(5, 1, 2, 0).Compras))
        Dim Preco = Comandos(Sub()
                                 Dim Calculo As New Classe_Calculo_Preco_Venda_Completo
                                 Calculo.Controlador_Filtro.Ordem_Tabela_Preco_Original = 1
                                 Calculo.Pesquisa_Produtos()
                             End Sub)

        ' The seven registers' searches (menu lines 85, 86, 88, 89, 91, 99, 102), by code.
        Assert.Equal(7, Cadastros.Where(Function(C) C.Contains("].[Codigo] ASC")).Count())
        Assert.Contains(Informacao, Function(C) C.Contains("[dbo].[Cli_For]"))
        ' The last entry date of each product.
        Assert.Contains(Preco, Function(C) C.Contains("MAX("))
    End Sub

End Class
