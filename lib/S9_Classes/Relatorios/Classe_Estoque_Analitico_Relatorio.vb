Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the stock of the products month by month through a year, in a branch (branch and year required), of the
''' product chosen or of every product the branch moved: the stock at the start of the year, what the movements whose
''' stock was effected brought in (entries) and took out (exits) each month and the stock at each month's end.
''' Analitico prints the twelve months of each product, Sintetico one line per product with the year's totals.
''' Pesquisar_Estoque_Analitico reads them and raises Pesquisa_Concluida; Abrir_Relatorio_Estoque_Analitico prints them.
''' </summary>
Public Class Classe_Estoque_Analitico_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Event Pesquisa_Concluida()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Ano As Object = Date.Today.Year
    ''' <summary>The year chosen (the screen's list of years; "" when none).</summary>
    Public Property Ano As Object
        Get
            Return _Ano
        End Get
        Set(value As Object)
            SetProperty(_Ano, value)
        End Set
    End Property

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}

    Private _Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Tipo_Relatorios_Contas)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    ''' <summary>The months of the products read by the last search, by product and month.</summary>
    Public Property Lista As New List(Of Linha_Estoque_Mes)
    ''' <summary>The products by name or code; Troca Código: the supplier code Tipo_Codigo_Trocar (1 to 6) for the product's own.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Nome", "Código"}
    Public Property Ordem As String = "Nome"
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1


    ''' <summary>The branch and the year are required.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Ano Is Nothing OrElse Not IsNumeric(Ano) OrElse CInt(Ano) < 1 Then Throw New Campo_Obrigatorio_Branco("Ano", "O campo 'Ano' deve ser preenchido.")
    End Sub

    ''' <summary>
    ''' The twelve months of each product from the stock before the year (Mes 0) and the entries and exits of each month:
    ''' each month's stock at its end is the one before it plus its entries less its exits.
    ''' </summary>
    Public Shared Function Meses(Produto As String, Saldo_Inicial As Decimal, Entradas As IDictionary(Of Integer, Decimal), Saidas As IDictionary(Of Integer, Decimal)) As List(Of Linha_Estoque_Mes)
        Dim Linhas As New List(Of Linha_Estoque_Mes)
        Dim Saldo = Saldo_Inicial
        For Mes = 1 To 12
            Dim Linha As New Linha_Estoque_Mes With {.Produto = Produto, .Mes = Mes, .Nome_Mes = Globalization.CultureInfo.GetCultureInfo("pt-BR").DateTimeFormat.GetMonthName(Mes),
                                                    .Saldo_Inicial = Saldo, .Entradas = If(Entradas.ContainsKey(Mes), Entradas(Mes), 0D), .Saidas = If(Saidas.ContainsKey(Mes), Saidas(Mes), 0D)}
            Saldo += Linha.Entradas - Linha.Saidas
            Linha.Saldo_Final = Saldo
            Linhas.Add(Linha)
        Next
        Return Linhas
    End Function

    ''' <summary>Validates the filters, reads the months of the products (Lista) and raises Pesquisa_Concluida.</summary>
    Public Sub Pesquisar_Estoque_Analitico()
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Produto = Chave_Filtro(Detalhe_Produto)
        Dim Inicio As New Date(CInt(Ano), 1, 1)
        Dim Fim = Inicio.AddYears(1)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Somas = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                         Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso Not M.Apagado AndAlso
                               M.Ordem_Filial = Filial AndAlso M.Data < Fim AndAlso (Produto = 0 OrElse I.Ordem_Prod_Serv = Produto)
                         Group By Ordem_Prod_Serv = I.Ordem_Prod_Serv, Mes = If(M.Data < Inicio, 0, M.Data.Value.Month), E_Entrada = (M.Entrada_Saida = Entrada)
                         Into Quantidade = Sum(I.Estoque_Efetivado)).ToList()
            Dim Ordens = Somas.Select(Function(S) S.Ordem_Prod_Serv).Distinct().ToList()
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
            Dim Trocar = Utilizar_Outro_Tipo_Codigo_Produto, Por_Codigo = Ordem = "Código"
            Dim Nomes = Produtos.ToDictionary(Function(P) CType(P.Ordem, Integer?),
                                              Function(P) If(Trocar, Classe_Inventario_Relatorio.Codigo_Fornecedor_Ou_Proprio(P, Tipo_Codigo_Trocar), P.Codigo) & " - " & P.Nome)
            Dim Chaves = Produtos.ToDictionary(Function(P) CType(P.Ordem, Integer?), Function(P) If(Por_Codigo, P.Codigo, P.Nome))
            Lista = New List(Of Linha_Estoque_Mes)
            For Each Do_Produto In Somas.GroupBy(Function(S) S.Ordem_Prod_Serv).OrderBy(Function(G) If(Chaves.ContainsKey(G.Key), Chaves(G.Key), ""))
                Dim Saldo_Inicial = Do_Produto.Where(Function(S) S.Mes = 0).Sum(Function(S) If(S.E_Entrada, S.Quantidade, -S.Quantidade))
                Dim Entradas = Do_Produto.Where(Function(S) S.Mes > 0 AndAlso S.E_Entrada).ToDictionary(Function(S) S.Mes, Function(S) S.Quantidade)
                Dim Saidas = Do_Produto.Where(Function(S) S.Mes > 0 AndAlso Not S.E_Entrada).ToDictionary(Function(S) S.Mes, Function(S) S.Quantidade)
                Lista.AddRange(Meses(If(Nomes.ContainsKey(Do_Produto.Key), Nomes(Do_Produto.Key), ""), Saldo_Inicial, Entradas, Saidas))
            Next
        End Using
        RaiseEvent Pesquisa_Concluida()
    End Sub

    ''' <summary>Prints the months of each product (Analitico) or each product's year (Sintetico).</summary>
    Public Sub Abrir_Relatorio_Estoque_Analitico()
        Dim Layout As New Modelo_Relatorio("Estoque Analítico - " & Convert.ToString(Ano))
        Dim Linhas As IEnumerable = Lista
        If Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico Then
            Linhas = (From L In Lista Group L By L.Produto Into Do_Produto = Group
                      Select New With {.Produto = Produto, .Saldo_Inicial = Do_Produto.First().Saldo_Inicial, .Entradas = Do_Produto.Sum(Function(X) X.Entradas),
                                       .Saidas = Do_Produto.Sum(Function(X) X.Saidas), .Saldo_Final = Do_Produto.Last().Saldo_Final}).ToList()
            Layout.Coluna("Produto", "Produto").Coluna("Saldo_Inicial", "Estoque Inicial", "N3").Coluna("Entradas", "Entradas", "N3", True).
                Coluna("Saidas", "Saídas", "N3", True).Coluna("Saldo_Final", "Estoque Final", "N3")
        Else
            Layout.Campo_Grupo = "Produto"
            Layout.Titulo_Grupo = "Produto: "
            Layout.Coluna("Nome_Mes", "Mês").Coluna("Saldo_Inicial", "Estoque Inicial", "N3").Coluna("Entradas", "Entradas", "N3", True).
                Coluna("Saidas", "Saídas", "N3", True).Coluna("Saldo_Final", "Estoque Final", "N3")
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
