Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the profitability of each sale: the sales of the branch (required), seller and customer chosen (all when
''' none), of a period or of a range of sale numbers (Selecao), each item costing its quantity at the price of the
''' table chosen (Ordem_Tabela) or, in the Corporate edition, at the product's cost price or average cost in the branch
''' (Custo_Momento_Venda, Custo_Medio_Momento_Venda: no table keeps the cost an item had when it was sold, so the
''' current one is used). One line per sale (Sintetico) or per item (Analitico), grouped by seller or customer when
''' asked. Pesquisar reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Lucratividade_Venda_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Selecoes
        Data
        Sequencia
    End Enum

    Public Enum Tipos
        Sintetico
        Analitico
    End Enum

    Public Enum Agrupamentos
        Nenhum
        Vendedor
        Cliente
    End Enum

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The price tables, to cost the items at the price of one of them.</summary>
    Public ReadOnly Property Controlador_Tabelas As New List(Of Tabelas_Preco)
    Public Property Ordem_Tabela As Integer

    Public ReadOnly Property Lista_Selecoes As Selecoes() = {Selecoes.Data, Selecoes.Sequencia}
    Public Property Selecao As Selecoes = Selecoes.Data
    Public Property Sequencia_Inicial As Decimal
    Public Property Sequencia_Final As Decimal

    ''' <summary>Cost the items at the product's cost price (Corporate edition).</summary>
    Public Property Custo_Momento_Venda As Boolean
    ''' <summary>Cost the items at the product's average cost (Corporate edition).</summary>
    Public Property Custo_Medio_Momento_Venda As Boolean

    Public ReadOnly Property Lista_Tipos As Tipos() = {Tipos.Sintetico, Tipos.Analitico}
    Public Property Tipo As Tipos = Tipos.Sintetico

    Public ReadOnly Property Lista_Agrupamentos As Agrupamentos() = {Agrupamentos.Nenhum, Agrupamentos.Vendedor, Agrupamentos.Cliente}
    Public Property Agrupar_Por As Agrupamentos = Agrupamentos.Nenhum

    ''' <summary>The items read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Lucratividade_Venda)

    Public Sub New()
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Controlador_Tabelas.AddRange(Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList())
            End Using
        Catch ex As Exception
            ' Without a database (the designer) no table is offered.
        End Try
        If Controlador_Tabelas.Count = 0 Then Controlador_Tabelas.Add(New Tabelas_Preco With {.Ordem = 0, .Nome = ""})
    End Sub

    ''' <summary>An item's line: its profit and margin on the sale (0 when sold for nothing).</summary>
    Public Shared Function Nova_Linha(Venda As Decimal, Custo As Decimal) As Linha_Lucratividade_Venda
        Return New Linha_Lucratividade_Venda With {.Venda = Venda, .Custo = Custo, .Lucro = Venda - Custo,
                                                   .Margem = If(Venda = 0, 0, Math.Round((Venda - Custo) * 100 / Venda, 2))}
    End Function

    ''' <summary>The items of each sale summed in one line per sale.</summary>
    Public Shared Function Por_Venda(Itens As IEnumerable(Of Linha_Lucratividade_Venda)) As List(Of Linha_Lucratividade_Venda)
        Return Itens.GroupBy(Function(I) New With {Key I.Sequencia, Key I.Data}).
            Select(Function(G)
                       Dim Linha = Nova_Linha(G.Sum(Function(I) I.Venda), G.Sum(Function(I) I.Custo))
                       Linha.Data = G.Key.Data : Linha.Sequencia = G.Key.Sequencia
                       Linha.Cliente = G.First().Cliente : Linha.Vendedor = G.First().Vendedor
                       Linha.Quantidade = G.Sum(Function(I) I.Quantidade)
                       Return Linha
                   End Function).ToList()
    End Function

    Private Sub Validar()
        If Selecao = Selecoes.Data Then
            Validar_Periodo()
        Else
            If Sequencia_Inicial <= 0 Then Throw New Campo_Obrigatorio_Branco("Sequência Inicial", "O campo 'Sequência Inicial' deve ser preenchido.")
            If Sequencia_Final <= 0 Then Throw New Campo_Obrigatorio_Branco("Sequência Final", "O campo 'Sequência Final' deve ser preenchido.")
            If Sequencia_Final < Sequencia_Inicial Then Throw New Campo_Obrigatorio_Branco("Sequência Final", "A sequência final não pode ser menor que a inicial.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Incorreto("Filial Acesso", "Informe a filial.")
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Custo_Momento_Venda Then Throw New Campo_Corporate("Preço Custo", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Custo_Medio_Momento_Venda Then Throw New Campo_Corporate("Preço Custo Médio", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
        If Not Custo_Momento_Venda AndAlso Not Custo_Medio_Momento_Venda AndAlso Ordem_Tabela = 0 Then
            Throw New Campo_Obrigatorio_Branco("Tabela", "Escolha a tabela de preços que dá o custo dos itens.")
        End If
    End Sub

    ''' <summary>Reads the items sold of the filters with their cost (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Por_Data = Selecao = Selecoes.Data
        Dim Inicio = If(Data_Inicial, Date.MinValue).Date, Fim = If(Data_Final, Date.MaxValue.AddDays(-1)).Date.AddDays(1)
        Dim Seq_Inicial = CInt(Sequencia_Inicial), Seq_Final = CInt(Sequencia_Final)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Vendedor = Chave_Filtro(Detalhe_Vendedor), Cliente = Chave_Filtro(Detalhe_Cliente)
        Dim Tabela = Ordem_Tabela, Pelo_Custo = Custo_Momento_Venda, Pelo_Medio = Custo_Medio_Momento_Venda
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Custos = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Filial)
                Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) P.Ordem_Tabela_Preco = Tabela)
                Dim Itens = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                             Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                             Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Clientes = Group
                             From C In Clientes.DefaultIfEmpty()
                             Group Join V In Contexto.Set(Of Funcionarios)() On M.Ordem_Vendedor1 Equals V.Ordem Into Vendedores = Group
                             From V In Vendedores.DefaultIfEmpty()
                             Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                   M.Ordem_Filial = Filial AndAlso (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                   ((Por_Data AndAlso M.Data >= Inicio AndAlso M.Data < Fim) OrElse (Not Por_Data AndAlso M.Sequencia >= Seq_Inicial AndAlso M.Sequencia <= Seq_Final))
                             Select M.Data, M.Sequencia, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, Apelido = V.Apelido, I.Codigo, I.Nome,
                                    I.Quantidade, I.Preco_Total_Com_Desconto,
                                    Custo_Filial = Custos.Where(Function(F) F.Ordem_Prod_Serv = I.Ordem_Prod_Serv).Select(Function(F) CType(F.Preco_Custo, Decimal?)).FirstOrDefault(),
                                    Medio_Filial = Custos.Where(Function(F) F.Ordem_Prod_Serv = I.Ordem_Prod_Serv).Select(Function(F) CType(F.Preco_Custo_Medio, Decimal?)).FirstOrDefault(),
                                    Preco_Tabela = Precos.Where(Function(P) P.Ordem_Prod_Serv = I.Ordem_Prod_Serv).Select(Function(P) CType(P.Preco, Decimal?)).FirstOrDefault()).ToList()
                Lista = Itens.Select(Function(I)
                                         Dim Linha = Nova_Linha(I.Preco_Total_Com_Desconto, Math.Round(I.Quantidade * If(If(Pelo_Medio, I.Medio_Filial, If(Pelo_Custo, I.Custo_Filial, I.Preco_Tabela)), 0D), 2))
                                         Linha.Data = I.Data : Linha.Sequencia = I.Sequencia
                                         Linha.Cliente = If(I.Codigo_Cliente Is Nothing, "", I.Codigo_Cliente & " - " & I.Nome_Cliente)
                                         Linha.Vendedor = If(I.Apelido, "")
                                         Linha.Produto = I.Codigo & " - " & I.Nome : Linha.Quantidade = I.Quantidade
                                         Return Linha
                                     End Function).OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro))
    End Sub

    ''' <summary>Prints the sales read (or their items) with sale, cost, profit and margin, grouped as asked, and the totals.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Lucratividade por Venda") With {.Paisagem = Tipo = Tipos.Analitico}
        Select Case Agrupar_Por
            Case Agrupamentos.Vendedor : Layout.Campo_Grupo = "Vendedor" : Layout.Titulo_Grupo = "Vendedor: "
            Case Agrupamentos.Cliente : Layout.Campo_Grupo = "Cliente" : Layout.Titulo_Grupo = "Cliente: "
        End Select
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Venda")
        If Agrupar_Por <> Agrupamentos.Cliente Then Layout.Coluna("Cliente", "Cliente")
        If Agrupar_Por <> Agrupamentos.Vendedor Then Layout.Coluna("Vendedor", "Vendedor")
        If Tipo = Tipos.Analitico Then Layout.Coluna("Produto", "Produto").Coluna("Quantidade", "Qtde.", "N3", True)
        Layout.Coluna("Venda", "Venda", "N2", True).Coluna("Custo", "Custo", "N2", True).Coluna("Lucro", "Lucro", "N2", True).Coluna("Margem", "Margem %", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Selecao = Selecoes.Data Then
            Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Else
            Layout.Cabecalho.Add(New Campo_Relatorio("Vendas") With {.Text = CInt(Sequencia_Inicial) & " a " & CInt(Sequencia_Final)})
        End If
        Dim Nome_Tabela = Controlador_Tabelas.Where(Function(T) T.Ordem = Ordem_Tabela).Select(Function(T) T.Nome).FirstOrDefault()
        Layout.Cabecalho.Add(New Campo_Relatorio("Custo") With {.Text = If(Custo_Medio_Momento_Venda, "Custo médio atual", If(Custo_Momento_Venda, "Preço de custo atual", "Tabela " & Nome_Tabela))})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Dim Linhas = If(Tipo = Tipos.Sintetico, Por_Venda(Lista), Lista)
        Select Case Agrupar_Por
            Case Agrupamentos.Vendedor : Linhas = Linhas.OrderBy(Function(L) L.Vendedor).ToList()
            Case Agrupamentos.Cliente : Linhas = Linhas.OrderBy(Function(L) L.Cliente).ToList()
        End Select
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
