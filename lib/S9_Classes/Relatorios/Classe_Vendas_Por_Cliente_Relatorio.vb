Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales (exit movements not deleted) of a period by customer: of a branch, a
''' customer, a class of customers, the sellers and the commissioned person chosen (all when not
''' chosen). Synthetic: one line per customer; analytic: the sales under each customer.
''' </summary>
Public Class Classe_Vendas_Por_Cliente_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Tipos_Relatorio
        Sintetico
        Analitico
    End Enum

    Private _Tipo_Relatorio As Tipos_Relatorio = Tipos_Relatorio.Sintetico

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Tipos_Relatorio As Tipos_Relatorio() = {Tipos_Relatorio.Sintetico, Tipos_Relatorio.Analitico}

    Public Property Tipo_Relatorio As Tipos_Relatorio
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Tipos_Relatorio)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    ''' <summary>The customers' order: the largest total first (the shares summed down in that order), by name or by code.</summary>
    Public ReadOnly Property Lista_Ordenacao As String() = {"Total", "Nome", "Código"}
    Public Property Ordenacao As String = "Total"

    ''' <summary>The customers read by the last search, the largest first.</summary>
    Public Property Linhas As New List(Of Linha_Vendas_Cliente)
    ''' <summary>The sales read by the last search (the analytic report lists them).</summary>
    Public Property Vendas As New List(Of Movimento)

    ''' <summary>Dates required, the final one not before the first; a code typed that names no row is refused.</summary>
    Protected Overridable Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        For Each Detalhe In {Tuple.Create(CType(Detalhe_Classe_Cliente, Detalhes_Sub_Tabela), "Classe Cliente"),
                             Tuple.Create(CType(Detalhe_Vendedor, Detalhes_Sub_Tabela), "Vendedor 1"),
                             Tuple.Create(CType(Detalhe_Vendedor2, Detalhes_Sub_Tabela), "Vendedor 2")}
            If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe.Item1.Valor_Chave)) AndAlso Detalhe.Item1.Valor_Salvar Is Nothing Then
                Throw New Campo_Incorreto(Detalhe.Item2, "O código informado em '" & Detalhe.Item2 & "' não existe.")
            End If
        Next
    End Sub


    ''' <summary>The sales of the filters and their customers (by key).</summary>
    Protected Sub Ler_Vendas(ByRef Clientes As Dictionary(Of Integer, Cli_For))
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Classe = Chave_Filtro(Detalhe_Classe_Cliente)
        Dim Vendedor = Chave_Filtro(Detalhe_Vendedor), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2), Comissionado = Chave_Filtro(Detalhe_Comissionado)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)()
            Dim Consulta = From M In Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking())
                           Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                           Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                                 M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                 (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso
                                 (Classe = 0 OrElse C.Ordem_Classe = Classe) AndAlso
                                 (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso (Vendedor2 = 0 OrElse M.Ordem_Vendedor2 = Vendedor2) AndAlso
                                 (Comissionado = 0 OrElse Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem AndAlso I.Ordem_Comissionado = Comissionado))
                           Select M
            Vendas = Consulta.OrderBy(Function(M) M.Data).ToList()
            Dim Ordens = Vendas.Select(Function(V) V.Ordem_Cli_For).Distinct().ToList()
            Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
        End Using
    End Sub

    ''' <summary>
    ''' One line per customer of the sales, the largest total first, with the number of sales, the
    ''' share of the total and the share summed down the list (in %, two decimals).
    ''' </summary>
    Public Shared Function Totalizar_Por_Cliente(Vendas As IEnumerable(Of Movimento), Clientes As IDictionary(Of Integer, Cli_For)) As List(Of Linha_Vendas_Cliente)
        Dim Linhas = (From Venda In Vendas
                      Group Venda By Venda.Ordem_Cli_For Into Do_Cliente = Group
                      Let Cliente = If(Clientes.ContainsKey(Ordem_Cli_For), Clientes(Ordem_Cli_For), Nothing)
                      Select New Linha_Vendas_Cliente With {
                          .Ordem_Cli_For = Ordem_Cli_For,
                          .Codigo = If(Cliente Is Nothing, "", Cliente.Codigo),
                          .Nome = If(Cliente Is Nothing, "", Cliente.Nome),
                          .Quantidade = Do_Cliente.Count(),
                          .Total = Do_Cliente.Sum(Function(V) V.Preco_Final_Somado)}).
                     OrderByDescending(Function(L) L.Total).ThenBy(Function(L) L.Nome).ToList()
        Dim Total = Linhas.Sum(Function(L) L.Total)
        Dim Acumulado As Decimal = 0
        For Each Linha In Linhas
            Acumulado += Linha.Total
            Linha.Percentual = If(Total = 0, 0, Math.Round(Linha.Total * 100 / Total, 2))
            Linha.Percentual_Acumulado = If(Total = 0, 0, Math.Round(Acumulado * 100 / Total, 2))
        Next
        Return Linhas
    End Function

    ''' <summary>The lines of the report from the sales read and their customers.</summary>
    Protected Overridable Function Totalizar(Clientes As Dictionary(Of Integer, Cli_For)) As List(Of Linha_Vendas_Cliente)
        Dim Por_Cliente = Totalizar_Por_Cliente(Vendas, Clientes)
        If Ordenacao = "Nome" Then Return Por_Cliente.OrderBy(Function(L) L.Nome).ToList()
        If Ordenacao = "Código" Then Return Por_Cliente.OrderBy(Function(L) L.Codigo).ToList()
        Return Por_Cliente
    End Function

    ''' <summary>Reads the sales of the filters by customer; Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisa_Vendas_Cliente()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Clientes As Dictionary(Of Integer, Cli_For) = Nothing
            Ler_Vendas(Clientes)
            Linhas = Totalizar(Clientes)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    Protected Function Novo_Modelo(Titulo As String) As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio(Titulo)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Classe de Clientes", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Layout.Filtro("Comissionado", Detalhe_Comissionado.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the report of the last search.</summary>
    Public Overridable Sub Abrir_Relatorio()
        If Tipo_Relatorio = Tipos_Relatorio.Analitico Then
            Dim Posicao As New Dictionary(Of Integer, Integer)
            For i = 0 To Linhas.Count - 1
                Posicao(Linhas(i).Ordem_Cli_For) = i
            Next
            Dim Layout = Novo_Modelo("Vendas por Cliente - Analítico")
            Layout.Campo_Grupo = "Cliente"
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Venda").Coluna("Total", "Total", "N2", True)
            Relatorio.Abrir(Vendas.OrderBy(Function(V) Posicao(V.Ordem_Cli_For)).ThenBy(Function(V) V.Data).
                                Select(Function(V) New With {.Cliente = Linhas(Posicao(V.Ordem_Cli_For)).Codigo & " - " & Linhas(Posicao(V.Ordem_Cli_For)).Nome,
                                                             V.Data, V.Sequencia, .Total = V.Preco_Final_Somado}).ToList(), Layout)
        Else
            Dim Layout = Novo_Modelo("Vendas por Cliente")
            Layout.Coluna("Codigo", "Código").Coluna("Nome", "Cliente").Coluna("Quantidade", "Vendas", "N0", True).
                Coluna("Total", "Total", "N2", True).Coluna("Percentual", "%", "N2")
            Relatorio.Abrir(Linhas, Layout)
        End If
    End Sub

End Class
