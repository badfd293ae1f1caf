Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The commissions by profit: the sales (exit movements not deleted, of an operation that generates commission) of the
''' branch (required) in the period, of the seller chosen (all when none), each under its first seller with its profit
''' (what it was sold for less its items' quantities at the price of the followed table, or at the product's cost price in
''' the branch when Usar_Custo_Produto) and the commission on that profit at the seller's rate for sales at once
''' (Funcionarios.Comissao_Vendas_Padrao_Vista). Imprimir reads and prints them; Ocorreu_Erro_Pesquisa or
''' Executou_Impressao follows.
''' </summary>
Public Class Classe_Comissoes_Por_Lucro_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Ocorreu_Erro_Pesquisa(ex As Exception)
    Public Event Executou_Impressao()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The price tables, one of which gives the items' cost.</summary>
    Public ReadOnly Property Tabelas_Disponiveis As New List(Of Tabelas_Preco)
    Public Property Tabela As Integer
    Public Property Usar_Custo_Produto As Boolean

    ''' <summary>The sales read by the last print.</summary>
    Public Property Linhas As New List(Of Linha_Comissao_Lucro)

    Public Sub New()
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Tabelas_Disponiveis.AddRange(Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList())
            End Using
        Catch ex As Exception
            ' Without a database (the designer) no table is offered.
        End Try
    End Sub

    ''' <summary>A sale's line: its profit and the commission on it at the seller's rate (in percent).</summary>
    Public Shared Function Nova_Linha(Venda As Decimal, Custo As Decimal, Taxa As Decimal) As Linha_Comissao_Lucro
        Return New Linha_Comissao_Lucro With {.Venda = Venda, .Custo = Custo, .Lucro = Venda - Custo,
                                              .Comissao = Math.Round((Venda - Custo) * Taxa / 100D, 2, MidpointRounding.AwayFromZero)}
    End Function

    Private Sub Validar()
        Validar_Periodo()
        If Chave_Filtro(Detalhe_Filial) = 0 Then
            If Convert.ToString(Detalhe_Filial.Valor_Chave).Trim() <> "" Then Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
            Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        End If
        If Not Usar_Custo_Produto AndAlso Tabela = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela", "Escolha a tabela de preços que dá o custo dos itens.")
    End Sub

    Private Function Ler() As List(Of Linha_Comissao_Lucro)
        Dim Saida = CStr(Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Vendedor = Chave_Filtro(Detalhe_Vendedor), Ordem_Tabela = Tabela, Pelo_Custo = Usar_Custo_Produto
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Filial)
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela)
            Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                         Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                         Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                         Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso O.Movimenta_Comissao <> 0 AndAlso Not I.Linha_Excluida AndAlso
                               M.Ordem_Filial = Filial AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso M.Ordem_Vendedor1 <> 0 AndAlso
                               (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor)
                         Select M.Ordem, M.Sequencia, M.Data, M.Ordem_Cli_For, M.Ordem_Vendedor1, I.Quantidade, I.Preco_Total_Com_Desconto,
                                Custo_Filial = Custos.Where(Function(F) F.Ordem_Prod_Serv = I.Ordem_Prod_Serv).Select(Function(F) CType(F.Preco_Custo, Decimal?)).FirstOrDefault(),
                                Preco_Tabela = Precos.Where(Function(P) P.Ordem_Prod_Serv = I.Ordem_Prod_Serv).Select(Function(P) CType(P.Preco, Decimal?)).FirstOrDefault()).ToList()
            Dim Ordens_Vendedores = Itens.Select(Function(I) I.Ordem_Vendedor1).Distinct().ToList()
            Dim Vendedores = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens_Vendedores.Contains(F.Ordem)).ToList().ToDictionary(Function(F) F.Ordem)
            Dim Ordens_Clientes = Itens.Select(Function(I) I.Ordem_Cli_For).Distinct().ToList()
            Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens_Clientes.Contains(C.Ordem)).ToList().ToDictionary(Function(C) C.Ordem)
            Return Itens.Where(Function(I) Vendedores.ContainsKey(I.Ordem_Vendedor1)).GroupBy(Function(I) I.Ordem).
                Select(Function(G)
                           Dim I = G.First(), F = Vendedores(I.Ordem_Vendedor1)
                           Dim Linha = Nova_Linha(G.Sum(Function(X) X.Preco_Total_Com_Desconto),
                                                  G.Sum(Function(X) Math.Round(X.Quantidade * If(If(Pelo_Custo, X.Custo_Filial, X.Preco_Tabela), 0D), 2)),
                                                  F.Comissao_Vendas_Padrao_Vista)
                           Linha.Vendedor = F.Nome : Linha.Sequencia = I.Sequencia : Linha.Data = I.Data
                           Linha.Cliente = If(Clientes.ContainsKey(I.Ordem_Cli_For), Clientes(I.Ordem_Cli_For).Nome, "")
                           Return Linha
                       End Function).OrderBy(Function(L) L.Vendedor).ThenBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
        End Using
    End Function

    ''' <summary>Checks the fields, reads the sales off the screen's thread and prints them; False (after Ocorreu_Erro_Pesquisa) on an error.</summary>
    Public Async Function Imprimir() As Task(Of Boolean)
        Try
            Validar()
            Linhas = Await Task.Run(Function() Ler())
            Abrir_Relatorio()
        Catch ex As Exception
            RaiseEvent Ocorreu_Erro_Pesquisa(ex)
            Return False
        End Try
        RaiseEvent Executou_Impressao()
        Return True
    End Function

    Private Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Comissões por Lucro")
        Layout.Campo_Grupo = "Vendedor"
        Layout.Titulo_Grupo = "Vendedor: "
        Layout.Coluna("Sequencia", "Venda").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Venda", "Venda", "N2", True).
            Coluna("Custo", "Custo", "N2", True).Coluna("Lucro", "Lucro", "N2", True).Coluna("Comissao", "Comissão", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Dim Nome_Tabela = Tabelas_Disponiveis.Where(Function(T) T.Ordem = Tabela).Select(Function(T) T.Nome).FirstOrDefault()
        Layout.Cabecalho.Add(New Campo_Relatorio("Custo") With {.Text = If(Usar_Custo_Produto, "Preço de custo atual", "Tabela " & Nome_Tabela)})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
