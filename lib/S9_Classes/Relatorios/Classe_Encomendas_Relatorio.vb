Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the customer orders (Encomendas) of the branch, supplier, customer and product chosen (all when none),
''' under each customer, with the product, quantity, situation (pending, delivered, cancelled) and the supplier and
''' date they were ordered from. Pesquisar_Encomendas reads them and raises Pesquisa_Concluida; Abrir_Relatorio
''' prints them.
''' </summary>
Public Class Classe_Encomendas_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")

    Public Property Layout As Tipo_Relatorio_Encomendas_Layout = Tipo_Relatorio_Encomendas_Layout.Sintetico

    ''' <summary>The orders read by the last search, by customer and date.</summary>
    Public Property Lista As New List(Of Linha_Encomenda_Relatorio)


    ''' <summary>Reads the orders of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Encomendas()
        Dim Erro As Exception = Nothing
        Try
            Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Cliente = Chave_Filtro(Detalhe_Cliente), Produto = Chave_Filtro(Detalhe_Prod_Serv)
            Dim Situacoes = [Enum].GetValues(GetType(Situacao_Encomenda)).Cast(Of Situacao_Encomenda)().
                ToDictionary(Function(S) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S)), Function(S) JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(S))
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidas = (From E In Contexto.Set(Of Encomendas)().AsNoTracking()
                             Join C In Contexto.Set(Of Cli_For)() On E.Ordem_Cli_For Equals C.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On E.Ordem_Prod_Serv Equals P.Ordem
                             Group Join F In Contexto.Set(Of Cli_For)() On E.Ordem_Fornecedor Equals F.Ordem Into Fornecedores = Group
                             From F In Fornecedores.DefaultIfEmpty()
                             Where (Filial = 0 OrElse E.Ordem_Filial = Filial) AndAlso (Fornecedor = 0 OrElse E.Ordem_Fornecedor = Fornecedor) AndAlso
                                   (Cliente = 0 OrElse E.Ordem_Cli_For = Cliente) AndAlso (Produto = 0 OrElse E.Ordem_Prod_Serv = Produto)
                             Select Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, E.Data, E.Sequencia, P.Codigo, P.Nome, E.Quantidade, E.Situacao,
                                    Nome_Fornecedor = If(F Is Nothing, "", F.Nome), E.Data_Pedido_Fornecedor).ToList()
                Lista = Lidas.Select(Function(E) New Linha_Encomenda_Relatorio With {
                                         .Cliente = E.Codigo_Cliente & " - " & E.Nome_Cliente, .Data = E.Data, .Sequencia = E.Sequencia,
                                         .Produto = E.Codigo & " - " & E.Nome, .Quantidade = E.Quantidade,
                                         .Situacao = If(E.Situacao IsNot Nothing AndAlso Situacoes.ContainsKey(E.Situacao), Situacoes(E.Situacao), E.Situacao),
                                         .Fornecedor = E.Nome_Fornecedor, .Data_Pedido_Fornecedor = E.Data_Pedido_Fornecedor}).
                              OrderBy(Function(E) E.Cliente).ThenBy(Function(E) E.Data).ThenBy(Function(E) E.Sequencia).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the orders read under each customer.</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Encomendas") With {.Campo_Grupo = "Cliente", .Titulo_Grupo = "Cliente: "}
        Modelo.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Encomenda").Coluna("Produto", "Produto").
            Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Situacao", "Situação").Coluna("Fornecedor", "Fornecedor").
            Coluna("Data_Pedido_Fornecedor", "Pedido ao Fornecedor", "dd/MM/yyyy")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Modelo.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
