Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the customer orders (Encomendas) still pending, made in the period, of the branch, supplier and product
''' chosen (all when none), under each supplier: the customer, product, quantity ordered and available and the date
''' they were ordered from the supplier (a page each when Quebrar_Pagina; a supplier code for the product's with
''' Utilizar_Outro_Tipo_Codigo_Produto). Pesquisar_Encomendas_Pendentes validates the period, reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Encomendas_Pendentes_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>Each supplier starts a new page (Pular).</summary>
    Public Property Quebrar_Pagina As Boolean
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The pending orders read by the last search, by supplier, date and sequence.</summary>
    Public Property Lista As New List(Of Linha_Encomenda_Pendente)


    ''' <summary>Validates the period, reads the pending orders (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Encomendas_Pendentes()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Produto = Chave_Filtro(Detalhe_Prod_Serv)
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Pendente = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidas = (From E In Contexto.Set(Of Encomendas)().AsNoTracking()
                             Join C In Contexto.Set(Of Cli_For)() On E.Ordem_Cli_For Equals C.Ordem
                             Join P In Contexto.Set(Of Prod_Serv)() On E.Ordem_Prod_Serv Equals P.Ordem
                             Group Join F In Contexto.Set(Of Cli_For)() On E.Ordem_Fornecedor Equals F.Ordem Into Fornecedores = Group
                             From F In Fornecedores.DefaultIfEmpty()
                             Where E.Situacao = Pendente AndAlso E.Data >= Inicio AndAlso E.Data < Fim AndAlso
                                   (Filial = 0 OrElse E.Ordem_Filial = Filial) AndAlso (Fornecedor = 0 OrElse E.Ordem_Fornecedor = Fornecedor) AndAlso
                                   (Produto = 0 OrElse E.Ordem_Prod_Serv = Produto)
                             Select E.Data, E.Sequencia, Codigo_Cliente = C.Codigo, Nome_Cliente = C.Nome, P.Codigo, P.Nome, E.Quantidade, E.Quantidade_Disponivel,
                                    Codigo_Fornecedor = If(F Is Nothing, "", F.Codigo), Nome_Fornecedor = If(F Is Nothing, "", F.Nome), E.Data_Pedido_Fornecedor).ToList()
                Dim Codigo_Trocado = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Lidas.Select(Function(E) E.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                Lista = Lidas.Select(Function(E) New Linha_Encomenda_Pendente With {
                                         .Fornecedor = If(E.Nome_Fornecedor = "", "(sem fornecedor)", E.Codigo_Fornecedor & " - " & E.Nome_Fornecedor),
                                         .Data = E.Data, .Sequencia = E.Sequencia, .Cliente = E.Codigo_Cliente & " - " & E.Nome_Cliente,
                                         .Produto = Codigo_Trocado(E.Codigo) & " - " & E.Nome, .Quantidade = E.Quantidade, .Quantidade_Disponivel = E.Quantidade_Disponivel,
                                         .Data_Pedido_Fornecedor = E.Data_Pedido_Fornecedor}).
                              OrderBy(Function(E) E.Fornecedor).ThenBy(Function(E) E.Data).ThenBy(Function(E) E.Sequencia).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the pending orders read under each supplier.</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Encomendas Pendentes") With {.Campo_Grupo = "Fornecedor", .Titulo_Grupo = "Fornecedor: ", .Quebrar_Pagina = Quebrar_Pagina}
        Modelo.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Encomenda").Coluna("Cliente", "Cliente").Coluna("Produto", "Produto").
            Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Quantidade_Disponivel", "Disponível", "N3", True).
            Coluna("Data_Pedido_Fornecedor", "Pedido ao Fornecedor", "dd/MM/yyyy")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
