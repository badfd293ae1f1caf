Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the lots of the products (View_Prod_Serv_Lotes) in the branch chosen (required): those whose validity
''' falls between the two dates, of the product chosen or of the products of the classification filters (all when
''' none), only those still holding a quantity when Somente_Estoque; by product and validity.
''' Pesquisar_Lotes validates, reads them and prints them.
''' </summary>
Public Class Classe_Lotes_Relatorio
    Inherits Classe_Relatorio_Periodo

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public Sub New()
        MyBase.New(Date.Today, Date.Today.AddMonths(1))
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Private _Somente_Estoque As Boolean = True
    ''' <summary>Only the lots still holding a quantity.</summary>
    Public Property Somente_Estoque As Boolean
        Get
            Return _Somente_Estoque
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Estoque, value)
        End Set
    End Property

    ''' <summary>The lots read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Lote_Relatorio)


    ''' <summary>The branch and the period are required.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>The lots of the branch, validity period and stock asked, by product and validity.</summary>
    Public Shared Function Escolher(Lotes As IEnumerable(Of View_Prod_Serv_Lotes), Filial As Integer, Inicio As Date, Fim As Date, Somente_Estoque As Boolean) As List(Of View_Prod_Serv_Lotes)
        Return Lotes.Where(Function(L) L.Ordem_Filial = Filial AndAlso L.Data_Validade.HasValue AndAlso L.Data_Validade.Value.Date >= Inicio AndAlso
                                       L.Data_Validade.Value.Date <= Fim AndAlso (Not Somente_Estoque OrElse L.Quantidade > 0)).
                     OrderBy(Function(L) L.Ordem_Prod_Serv).ThenBy(Function(L) L.Data_Validade).ToList()
    End Function

    ''' <summary>Validates the filters, reads the lots and prints them.</summary>
    Public Sub Pesquisar_Lotes()
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date
        Dim Ate = Fim.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().
                Where(Function(P) (Produto = 0 OrElse P.Ordem = Produto) AndAlso
                                  (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                  (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                  (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                  (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3))
            Dim Lidos = (From L In Contexto.Set(Of View_Prod_Serv_Lotes)().AsNoTracking()
                         Where L.Ordem_Filial = Filial AndAlso L.Data_Validade >= Inicio AndAlso L.Data_Validade < Ate AndAlso
                               Produtos.Any(Function(P) P.Ordem = L.Ordem_Prod_Serv)).ToList()
            Dim Ordens = Lidos.Select(Function(L) L.Ordem_Prod_Serv).Distinct().ToList()
            Dim Nomes = Produtos.Where(Function(P) Ordens.Contains(P.Ordem)).Select(Function(P) New With {P.Ordem, P.Codigo, P.Nome}).ToList().ToDictionary(Function(P) P.Ordem)
            Linhas = (From L In Escolher(Lidos, Filial, Inicio, Fim, Somente_Estoque)
                      Let P = If(L.Ordem_Prod_Serv.HasValue AndAlso Nomes.ContainsKey(L.Ordem_Prod_Serv.Value), Nomes(L.Ordem_Prod_Serv.Value), Nothing)
                      Order By If(P Is Nothing, "", P.Nome), L.Data_Validade
                      Select New Linha_Lote_Relatorio With {.Codigo = If(P Is Nothing, "", P.Codigo), .Produto = If(P Is Nothing, "", P.Nome), .Lote = L.Lote,
                                                            .Data_Fabricacao = L.Data_Fabricacao, .Data_Validade = L.Data_Validade, .Quantidade = L.Quantidade}).ToList()
        End Using
        Abrir_Relatorio()
    End Sub

    ''' <summary>Prints the lots read, grouped by product.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Lotes")
        Layout.Campo_Grupo = "Codigo+Produto"
        Layout.Titulo_Grupo = "Produto: "
        Layout.Coluna("Lote", "Lote").Coluna("Data_Fabricacao", "Fabricação", "dd/MM/yyyy").Coluna("Data_Validade", "Validade", "dd/MM/yyyy").
            Coluna("Quantidade", "Quantidade", "N3", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Validade") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
